''' <summary>
''' Models the corrosion allowance for steel wall members. The class holds zone rates or fixed
''' losses, water and splash zone definitions and minimum thickness settings, and it saves, loads,
''' copies and rescales them. At analysis time, SetELWelevations places the high and low water and
''' splash elevations for each side of the wall, TLossOneSide finds the zone an elevation falls in,
''' and ThickLoss gives half of that zone's loss for one side. The two side losses then thin a sheet
''' pile section by a thickness ratio, reshape other beam types through ReturnAdjustedSteelBeam, or
''' rescale a combi wall's equivalent beam. Most steps write their working into a MyXML_Result
''' report.
''' </summary>
Module MOD_SheetPileCorrosion
    Public Class SheetPileCorrosion
        ''' <summary>
        ''' Main on/off switch; Copy transfers it only when asked to.
        ''' </summary>
        Public ExamineCorrosion As Boolean
        ''' <summary>
        ''' Years; when AnalysisType is 0, ThickLoss multiplies the per-year rates by it.
        ''' </summary>
        Public DesignLife As Double
        ''' <summary>
        ''' ThickLoss tests for exactly 0; every other value selects the fixed thickness losses.
        ''' </summary>
        Public AnalysisType As Integer
        Public CorrosionRateSplashZone As Double
        Public CorrosionRateSoil As Double
        Public CorrosionRateIntertidalZone As Double
        Public ThickLossSplashZone As Double
        Public ThickLossSoil As Double
        Public ThickLossIntertidalZone As Double
        ''' <summary>
        ''' When True, the water and splash elevations are fixed values shared by both sides. When
        ''' False, MeanHighWaterEL and MeanLowWaterEL are offsets from each side's water level, as
        ''' applied in SetELWelevations.
        ''' </summary>
        Public DefinitionsAreAbsolute As Boolean
        Public MeanHighWaterEL As Double        '  high water line (not water table) elevation
        Public MeanLowWaterEL As Double         '  low water line (not water table) elevation
        Public MeanLowWaterSplashDepth As Double    '  elevation = MLW_EL + MLWsDepth
        Public MeanHighWaterSplashDepth As Double 'elevation= MHW_EL + MHW_SplashDepth
        Public UseMinSectionPercent As Boolean
        Public MinSectionPercentRequired As Double 'if allowed section remaining (percent)
        Public MinThickness As Double
        Public ExamineCorrosionForAllSections As Boolean

        ''' <summary>
        ''' Leaves every field at its type default (zero or False); Copy uses it when the target is
        ''' Nothing.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Fills project defaults for the unit system chosen by MyU. Losses are set first and rates
        ''' derived from them, so the default rates reproduce the default losses over the default
        ''' life: 0.375 / 50 = 0.0075 and 0.175 / 50 = 0.0035 per year after rounding to five
        ''' places. ModifyUnits rescales the thickness values only for MyU = 1 or MyU above 2; MyU
        ''' of 0 or 2 keeps the values as written.
        ''' </summary>
        Public Sub New(ByRef MyU As Integer)
            DesignLife = 50      ' years
            AnalysisType = 0   '0=use corrosion rates,1=use user specified lost thickness
            ThickLossSplashZone = 0.375
            ThickLossSoil = 0.175
            ThickLossIntertidalZone = 0.175
            MinThickness = 0.635    ' =.025"
            CorrosionRateSplashZone = Math.Round(ThickLossSplashZone / DesignLife, 5)
            CorrosionRateSoil = Math.Round(ThickLossSoil / DesignLife, 5)
            CorrosionRateIntertidalZone = Math.Round(ThickLossIntertidalZone / DesignLife, 5)

            ' Water elevations and splash depths are assigned after ModifyUnits, so they are not
            ' scaled. MinThickness set here also replaces the value ModifyUnits just converted.
            If MyU = 1 Then
                Dim F = DetermineUnitConvertor(UnitConvert(1), UnitConvert(0))
                Call ModifyUnits(F, True)
                MeanHighWaterSplashDepth = 3   ' maybe land height=2.438m (8ft) plus 0.6m of fill (2 feet) +0.5m(18") above = 3.0 m
                MeanLowWaterSplashDepth = 3   'low water_ elevation = -1.2m (4ft), intertidal zone is -1.2 to -3.7 m (-12ft) and splash zone th -16.4ft
                DefinitionsAreAbsolute = False
                MeanLowWaterEL = -5 'meters
                MeanHighWaterEL = 2 'meters
                MinThickness = 0.25
            Else
                ' UnitConvert(MyU - 1) picks the target convertor, so MyU = 3 converts from
                ' UnitConvert(1) to UnitConvert(2).
                If MyU > 2 Then
                    Dim T = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyU - 1))
                    Call ModifyUnits(T, True)
                End If
                MeanHighWaterSplashDepth = 1   ' maybe land height=2.438m (8ft) plus 0.6m of fill (2 feet) +0.5m(18") above = 3.0 m
                MeanLowWaterSplashDepth = 1   'low water_ elevation = -1.2m (4ft), intertidal zone is -1.2 to -3.7 m (-12ft) and splash zone th -16.4ft
                DefinitionsAreAbsolute = False
                ' With DefinitionsAreAbsolute False these are offsets, so low water sits 1.5 below
                ' and high water 0.5 above each side's water level.
                MeanLowWaterEL = -1.5
                MeanHighWaterEL = 0.5
            End If
            ' These two settings carry no length unit and are the same for every MyU.
            UseMinSectionPercent = False
            MinSectionPercentRequired = 85
        End Sub

        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and one child element per field.
        ''' Each value is stored as its CStr text, so numbers follow the current culture's format,
        ''' and ReadXML's CDbl and CBool must parse under the same format.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("ExamineCorrosion", CStr(ExamineCorrosion))
            w.WriteElementString("DesignLife", CStr(DesignLife))
            w.WriteElementString("AnalysisType", CStr(AnalysisType))
            w.WriteElementString("ThickLossSplashZone", CStr(ThickLossSplashZone))
            w.WriteElementString("ThickLossSoil", CStr(ThickLossSoil))
            w.WriteElementString("ThickLossIntertidalZone", CStr(ThickLossIntertidalZone))
            w.WriteElementString("CorrosionRateSplashZone", CStr(CorrosionRateSplashZone))
            w.WriteElementString("CorrosionRateSoil", CStr(CorrosionRateSoil))
            w.WriteElementString("CorrosionRateIntertidalZone", CStr(CorrosionRateIntertidalZone))
            ' The two splash depth elements are paired with fields crosswise here. ReadXML pairs
            ' the same names back the same way, so a write followed by ReadXML restores each
            ' field. Changing only one of the two methods would swap the depths in saved files.
            w.WriteElementString("MeanLowWaterSplashDepth", CStr(MeanHighWaterSplashDepth))
            w.WriteElementString("MeanHighWaterSplashDepth", CStr(MeanLowWaterSplashDepth))
            w.WriteElementString("DefinitionsAreAbsolute", CStr(DefinitionsAreAbsolute))
            w.WriteElementString("MeanLowWaterEL", CStr(MeanLowWaterEL))
            w.WriteElementString("MeanHighWaterEL", CStr(MeanHighWaterEL))
            w.WriteElementString("UseMinSectionPercent", CStr(UseMinSectionPercent))
            w.WriteElementString("MinSectionPercentRequired", CStr(MinSectionPercentRequired))
            w.WriteElementString("MinThickness", CStr(MinThickness))
            w.WriteElementString("ExamineCorrosionForAllSections", CStr(ExamineCorrosionForAllSections))
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Matches child nodes by local name. Unknown names are ignored, and fields with no node
        ''' keep their current values, so call it on an object that already holds defaults. A
        ''' malformed number or boolean makes CDbl, CInt or CBool throw.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each xN As System.Xml.XmlNode In wn
                Select Case xN.LocalName
                    Case "ExamineCorrosion" : ExamineCorrosion = CBool(xN.InnerText)
                    Case "DesignLife" : DesignLife = CDbl(xN.InnerText)
                    Case "AnalysisType" : AnalysisType = CInt(xN.InnerText)
                    Case "ThickLossSplashZone" : ThickLossSplashZone = CDbl(xN.InnerText)
                    Case "ThickLossSoil" : ThickLossSoil = CDbl(xN.InnerText)
                    Case "ThickLossIntertidalZone" : ThickLossIntertidalZone = CDbl(xN.InnerText)
                    Case "CorrosionRateSplashZone" : CorrosionRateSplashZone = CDbl(xN.InnerText)
                    Case "CorrosionRateSoil" : CorrosionRateSoil = CDbl(xN.InnerText)
                    Case "CorrosionRateIntertidalZone" : CorrosionRateIntertidalZone = CDbl(xN.InnerText)
                    Case "MeanLowWaterSplashDepth" : MeanHighWaterSplashDepth = CDbl(xN.InnerText)
                    Case "MeanHighWaterSplashDepth" : MeanLowWaterSplashDepth = CDbl(xN.InnerText)
                    Case "DefinitionsAreAbsolute" : DefinitionsAreAbsolute = CBool(xN.InnerText)
                    Case "MeanLowWaterEL" : MeanLowWaterEL = CDbl(xN.InnerText)
                    Case "MeanHighWaterEL" : MeanHighWaterEL = CDbl(xN.InnerText)
                    Case "UseMinSectionPercent" : UseMinSectionPercent = CBool(xN.InnerText)
                    Case "MinSectionPercentRequired" : MinSectionPercentRequired = CDbl(xN.InnerText)
                    Case "MinThickness" : MinThickness = CDbl(xN.InnerText)
                    Case "ExamineCorrosionForAllSections" : ExamineCorrosionForAllSections = CBool(xN.InnerText)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Multiplies thickness-type fields (losses, rates, minimum thickness) by U.D and
        ''' elevation-type fields by U.L; DesignLife and the percent setting are left alone. When
        ''' rounding, losses keep rD + 3 decimals and rates rD + 5, so small per-year rates such as
        ''' 0.0075 keep their digits even at a low rD.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ThickLossIntertidalZone *= U.D
            ThickLossSoil *= U.D
            ThickLossSplashZone *= U.D
            CorrosionRateIntertidalZone *= U.D
            CorrosionRateSoil *= U.D
            CorrosionRateSplashZone *= U.D
            MeanHighWaterEL *= U.L
            MeanHighWaterSplashDepth *= U.L
            MeanLowWaterEL *= U.L
            MeanLowWaterSplashDepth *= U.L
            MinThickness *= U.D
            If DoRound Then
                ThickLossIntertidalZone = Math.Round(ThickLossIntertidalZone, U.rD + 3)
                ThickLossSoil = Math.Round(ThickLossSoil, U.rD + 3)
                ThickLossSplashZone = Math.Round(ThickLossSplashZone, U.rD + 3)
                MinThickness = Math.Round(MinThickness, U.rD)
                CorrosionRateIntertidalZone = Math.Round(CorrosionRateIntertidalZone, U.rD + 5)
                CorrosionRateSoil = Math.Round(CorrosionRateSoil, U.rD + 5)
                CorrosionRateSplashZone = Math.Round(CorrosionRateSplashZone, U.rD + 5)
                MeanHighWaterEL = Math.Round(MeanHighWaterEL, U.rL)
                MeanHighWaterSplashDepth = Math.Round(MeanHighWaterSplashDepth, U.rL)
                MeanLowWaterEL = Math.Round(MeanLowWaterEL, U.rL)
                MeanLowWaterSplashDepth = Math.Round(MeanLowWaterSplashDepth, U.rL)
            End If
        End Sub
        ''' <summary>
        ''' Copies the settings into S2, creating it when it is Nothing; because S2 is ByRef, the
        ''' new instance reaches the caller's variable. ExamineCorrosion is copied only when
        ''' OptCopyOptionToConsider is True, so a target can keep its own switch while taking every
        ''' other setting.
        ''' </summary>
        Public Sub Copy(ByRef S2 As SheetPileCorrosion, ByRef OptCopyOptionToConsider As Boolean)
            If S2 Is Nothing Then S2 = New SheetPileCorrosion
            If OptCopyOptionToConsider Then S2.ExamineCorrosion = ExamineCorrosion
            S2.DesignLife = DesignLife
            S2.AnalysisType = AnalysisType
            S2.ThickLossSplashZone = ThickLossSplashZone
            S2.ThickLossSoil = ThickLossSoil
            S2.ThickLossIntertidalZone = ThickLossIntertidalZone
            S2.CorrosionRateSplashZone = CorrosionRateSplashZone
            S2.CorrosionRateSoil = CorrosionRateSoil
            S2.CorrosionRateIntertidalZone = CorrosionRateIntertidalZone
            S2.MeanLowWaterSplashDepth = MeanLowWaterSplashDepth
            S2.MeanHighWaterSplashDepth = MeanHighWaterSplashDepth
            S2.DefinitionsAreAbsolute = DefinitionsAreAbsolute
            S2.MeanLowWaterEL = MeanLowWaterEL
            S2.MeanHighWaterEL = MeanHighWaterEL
            S2.UseMinSectionPercent = UseMinSectionPercent
            S2.MinSectionPercentRequired = MinSectionPercentRequired
            S2.MinThickness = MinThickness
            S2.ExamineCorrosionForAllSections = ExamineCorrosionForAllSections
        End Sub
        ''' <summary>
        ''' Builds one DIV-separated record that ends in vbCrLf, with no DIV before the line break.
        ''' FromString reads the fields in this exact order, so adding, removing or reordering a
        ''' field here needs the same change there.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIV As String) As String

            Return CStr(ExamineCorrosion) & DIV & DesignLife & DIV & AnalysisType & DIV &
                        CorrosionRateSplashZone & DIV & CorrosionRateSoil & DIV & CorrosionRateIntertidalZone & DIV &
                        ThickLossSplashZone & DIV & ThickLossSoil & DIV & ThickLossIntertidalZone & DIV &
                         DefinitionsAreAbsolute & DIV & MeanHighWaterEL & DIV & MeanLowWaterEL & DIV &
                         MeanLowWaterSplashDepth & DIV & MeanHighWaterSplashDepth & DIV & UseMinSectionPercent & DIV &
                         MinSectionPercentRequired & DIV & MinThickness & vbCrLf
        End Function
        ''' <summary>
        ''' Parses a record made by ToString, starting at position n in e. The same n is passed to
        ''' every GetTextToCharNew call, so the fields must be read in ToString's order. The last
        ''' field is read up to vbCrLf instead of DIV. Each result is assigned to its typed field by
        ''' implicit conversion.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef MyVER As Double, ByRef DIV As String, ByRef n As Integer)
            ExamineCorrosion = GetTextToCharNew(e, n, DIV)
            DesignLife = GetTextToCharNew(e, n, DIV)
            AnalysisType = GetTextToCharNew(e, n, DIV)
            CorrosionRateSplashZone = GetTextToCharNew(e, n, DIV)
            CorrosionRateSoil = GetTextToCharNew(e, n, DIV)
            CorrosionRateIntertidalZone = GetTextToCharNew(e, n, DIV)
            ThickLossSplashZone = GetTextToCharNew(e, n, DIV)
            ThickLossSoil = GetTextToCharNew(e, n, DIV)
            ThickLossIntertidalZone = GetTextToCharNew(e, n, DIV)
            DefinitionsAreAbsolute = GetTextToCharNew(e, n, DIV)
            MeanHighWaterEL = GetTextToCharNew(e, n, DIV)
            MeanLowWaterEL = GetTextToCharNew(e, n, DIV)
            MeanLowWaterSplashDepth = GetTextToCharNew(e, n, DIV)
            MeanHighWaterSplashDepth = GetTextToCharNew(e, n, DIV)
            UseMinSectionPercent = GetTextToCharNew(e, n, DIV)
            MinSectionPercentRequired = GetTextToCharNew(e, n, DIV)
            MinThickness = GetTextToCharNew(e, n, vbCrLf)
        End Sub
        '===========================================================================================================
        Public Function AdjustSheetBeamProperties(ByRef BM As SteelBeam, ByRef EL As Double, ByRef ST As Stage, ByRef MyN As Integer, ByRef S As MOD_SheetPiles.SheetPile, ByRef TlossCalc As Double, ByRef WallX As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            ' Finds the remaining flange thickness at elevation EL from both sides' losses, then
            ' scales BM's properties by the ratio of that thickness to the original S.Tf.
            ' TlossCalc receives the summed loss through SheetPile_Tnew, and the remaining
            ' thickness is returned.
            Dim tF = S.Tf
            Dim tNew = SheetPile_Tnew(EL, ST, MyN, S, TlossCalc, WallX, MyXML, MyI)
            Call AdjustBeamProperties(BM, tNew, tF, MyXML, MyI)
            Return tNew
        End Function
        ''' <summary>
        ''' Scales every section property linearly by tNew / tF, treating the profile as a thin
        ''' plate whose properties grow in proportion to thickness. Example: tF = 10 and tNew = 8
        ''' give a factor of 0.8, so A = 100 becomes 80, and a web with tw = 9 loses the same 2 and
        ''' becomes 7. tF must be nonzero.
        ''' </summary>
        Public Sub AdjustBeamProperties(ByRef BM As SteelBeam, ByRef tNew As Double, ByRef tF As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
            BM.Sxx *= (tNew / tF)
            BM.Syy *= (tNew / tF)
            BM.A *= (tNew / tF)
            BM.Ixx *= (tNew / tF)
            BM.Iyy *= (tNew / tF)
            BM.Zxx *= (tNew / tF)
            BM.Zyy *= (tNew / tF)
            ' The web loses the same absolute thickness as the flange, floored at zero, while the
            ' flange takes tNew directly.
            Dim tLoss = tF - tNew
            BM.tf = tNew
            BM.tw = Math.Max(BM.tw - tLoss, 0.0)
            ' Report lines are written only when a report is passed. This method accepts Nothing;
            ' the other report-writing methods here call MyXML without a check.
            If MyXML IsNot Nothing Then
                MyXML.Add_FractionSimple("Adjust section properties for corrosion by m", "", "", "t", "final", "", "", "t", "f.initial", "", "", Math.Round(tNew / tF, 3), "")
                MyXML.Add_TwoParameterSubtract("t", "web.final", "t", "w", "t", "loss", Math.Round(BM.tw, MyI.RoundDX + 1), MyI.UnitD)
                MyXML.Add_TwoParameterMultiply("A", "final", "A", "st", "m", , Math.Round(BM.A, MyI.RoundSX), MyI.UnitA)
                MyXML.Add_TwoParameterMultiply("I", "xx.final", "I", "xx", "m", , Math.Round(BM.Ixx, MyI.RoundSX), MyI.UnitI)
                MyXML.Add_TwoParameterMultiply("I", "yy.final", "I", "yy", "m", , Math.Round(BM.Iyy, MyI.RoundSX), MyI.UnitI)
                MyXML.Add_TwoParameterMultiply("S", "xx.final", "S", "xx", "m", , Math.Round(BM.Sxx, MyI.RoundSX), MyI.UnitSxx)
                MyXML.Add_TwoParameterMultiply("S", "yy.final", "S", "yy", "m", , Math.Round(BM.Syy, MyI.RoundSX), MyI.UnitSxx)
                MyXML.Add_TwoParameterMultiply("Z", "xx.final", "Z", "xx", "m", , Math.Round(BM.Zxx, MyI.RoundSX), MyI.UnitSxx)
                MyXML.Add_TwoParameterMultiply("Z", "yy.final", "Z", "yy", "m", , Math.Round(BM.Zyy, MyI.RoundSX), MyI.UnitSxx)
            End If

        End Sub
        ''' <summary>
        ''' Applies the same linear ratio to the sheet's own Sxx; for example, Tf = 10 and tFNew = 9
        ''' give 0.9 × Sxx.
        ''' </summary>
        Public Function SheetPile_AdjustedSxx(ByRef tFNew As Double, ByRef s As SheetPile) As Double
            Dim m As Double = tFNew / s.Tf
            Return s.Sxx * m
        End Function
        ''' <summary>
        ''' Remaining flange thickness is the original S.Tf minus the summed left and right losses,
        ''' floored at zero. TlossCalculated is overwritten with the summed loss for the caller.
        ''' </summary>
        Public Function SheetPile_Tnew(ByRef EL As Double, ByRef ST As Stage, ByRef MyN As Integer, ByRef S As SheetPile, ByRef TlossCalculated As Double, ByRef WallX As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim rValue = S.Tf
            TlossCalculated = TLossBothSides(EL, ST, MyN, WallX, MyXML, MyI)
            rValue -= TlossCalculated
            rValue = Math.Max(rValue, 0.0)
            MyXML.Add_TwoParameterSubtract("t", "final", "t", "f.initial", "T", "loss", Math.Round(rValue, MyI.RoundDX + 3), MyI.UnitD & " final section thickness (not smaller than zero)")

            ' The result reaches zero only through the floor above, when the summed loss equals or
            ' exceeds S.Tf. The warning goes into the report, but zero is still returned.
            If rValue <= 0.0 Then
                MyXML.Add_SimpleText("WARNING: Section is totally lost due to corrosion.")
            End If
            Return rValue
        End Function

        ''' <summary>
        ''' Computes the total loss at one elevation. Each side gets its own water and splash
        ''' elevations from SetELWelevations, then TLossOneSide classifies EL against them and that
        ''' side's soil surface. The four elevation variables are reused for both sides;
        ''' SetELWelevations overwrites all four each time, so right-side values never mix with
        ''' left. Example with default rates: left side in a splash band and right side below soil
        ''' gives 0.1875 + 0.0875 = 0.275.
        ''' </summary>
        Public Function TLossBothSides(ByRef EL As Double, ByRef ST As Stage, ByRef MyN As Integer, ByRef WallX As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim tL, tR, tTotal As Double
            Dim ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH As Double

            MyXML.Add_SimpleText("Water level and splash zone elevations on left side:")
            Call SetELWelevations(-1, MyN, ST, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, WallX)
            MyXML.Add_SimpleEqual("EL", "high.GWT.L", Math.Round(ELhighGWT, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "low.GWT.L", Math.Round(ELlowGWT, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "top.Splashzone.L", Math.Round(ELtopSPLASH, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "bot.Splashzone.L", Math.Round(ELbotSPLASH, 3), MyI.UnitL)
            ' The left soil elevation is the Y of the last point of SurfaceL; the right one is the
            ' Y of the first point of SurfaceR.
            tL = TLossOneSide(EL, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, MyXML, MyI.UnitL, "L", MyI.UnitD)

            MyXML.Add_SimpleText("Water level and splash zone elevations on right side:")
            Call SetELWelevations(1, MyN, ST, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, WallX)
            MyXML.Add_SimpleEqual("EL", "high.GWT.R", Math.Round(ELhighGWT, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "low.GWT.R", Math.Round(ELlowGWT, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "top.Splashzone.R", Math.Round(ELtopSPLASH, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "bot.Splashzone.R", Math.Round(ELbotSPLASH, 3), MyI.UnitL)
            tR = TLossOneSide(EL, ST.SurfaceR(0).Y, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, MyXML, MyI.UnitL, "R", MyI.UnitD)

            tTotal = tL + tR
            MyXML.Add_TwoParameterAdd("T", "loss", "T", "loss.L", "T", "loss.R", Math.Round(tTotal, MyI.RoundDX + 3), MyI.UnitD)
            Return tTotal
        End Function
        ''' <summary>
        ''' Sets four elevations for one side. Absolute definitions use the stored elevations
        ''' directly; otherwise they are offsets from the side's water level, WL for SIDE = -1 and
        ''' BL for SIDE = 1. Splash zones reach up from high water and down from low water. Relative
        ''' example: W = 2, MeanHighWaterEL = 0.5, MeanLowWaterEL = -1.5 and both depths 1 give high
        ''' 2.5, low 0.5, top splash 3.5 and bottom splash -0.5.
        ''' </summary>
        Public Sub SetELWelevations(ByRef SIDE As Integer, ByRef MyN As Integer, ByRef ST As Stage, ByRef ELhighGWT As Double, ByRef ELlowGWT As Double, ByRef ELtopSPLASH As Double, ByRef ELbotSPLASH As Double, ByRef WallX As Double)
            Dim WL, BL, W As Double
            If DefinitionsAreAbsolute Then
                ELhighGWT = MeanHighWaterEL
                ELlowGWT = MeanLowWaterEL
                ELtopSPLASH = ELhighGWT + MeanHighWaterSplashDepth
                ELbotSPLASH = ELlowGWT - MeanLowWaterSplashDepth
            Else
                Call ST.GetLeftRightWaterElev(WL, BL, WallX)
                ' Any SIDE other than -1 or 1 leaves W at 0, so the offsets are then measured from
                ' elevation zero.
                Select Case SIDE
                    Case -1 : W = WL
                    Case 1 : W = BL
                End Select
                ELhighGWT = W + MeanHighWaterEL
                ELlowGWT = W + MeanLowWaterEL
                ELtopSPLASH = ELhighGWT + MeanHighWaterSplashDepth
                ELbotSPLASH = ELlowGWT - MeanLowWaterSplashDepth
            End If
        End Sub

        ''' <summary>
        ''' Checks EL in this order: at or below soil, upper splash band, between low and high
        ''' water, lower splash band, then below the lower splash band. The first match wins, so
        ''' soil overrides any water zone. Splash bands use ThickLoss type 0, the two other water
        ''' bands type 1, and soil type 2. With elevations 3.5, 2.5, 0.5 and -0.5 and soil at -3: EL
        ''' = 3 is upper splash, EL = 1 is between the water levels, and EL = -1 is below the splash
        ''' band. An EL above both the top splash elevation and the soil matches no branch and
        ''' returns 0.
        ''' </summary>
        Public Function TLossOneSide(ByRef EL As Double, ByRef ELsoil As Double, ByRef ELhighGWT As Double, ByRef ELlowGWT As Double, ByRef ELtopSPLASH As Double, ByRef ELbotSPLASH As Double, ByRef MyXML As MyXML_Result, ByRef MyUnitL As String, ByVal sideDES As String, ByRef MyUnitDX As String) As Double
            Dim LostThick As Double
            If EL <= ELsoil Then
                LostThick = ThickLoss(2, MyXML, MyUnitDX)
                MyXML.Add_SimpleEqual("t", "loss." & sideDES, Math.Round(LostThick, 7), " below soil")
            ElseIf EL <= ELtopSPLASH And EL >= ELhighGWT Then 'in high water intertidal zone
                LostThick = ThickLoss(0, MyXML, MyUnitDX)
                MyXML.Add_SimpleEqual("t", "loss." & sideDES, Math.Round(LostThick, 7), " in high splash zone")
            ElseIf EL < ELhighGWT And EL > ELlowGWT Then
                LostThick = ThickLoss(1, MyXML, MyUnitDX)
                MyXML.Add_SimpleEqual("t", "loss." & sideDES, Math.Round(LostThick, 7), " in upper intertidal zone")
            ElseIf EL <= ELlowGWT And EL >= ELbotSPLASH Then 'in low water intertidal zone
                LostThick = ThickLoss(0, MyXML, MyUnitDX)
                MyXML.Add_SimpleEqual("t", "loss." & sideDES, Math.Round(LostThick, 7), " in low splash zone")
            ElseIf EL < ELbotSPLASH Then
                LostThick = ThickLoss(1, MyXML, MyUnitDX)
                MyXML.Add_SimpleEqual("t", "loss." & sideDES, Math.Round(LostThick, 7), " in lower intertidal zone")
            End If
            Return LostThick
        End Function
        ''' <summary>
        ''' Returns one side's loss for a zone type (0 splash, 1 intertidal, 2 soil). With
        ''' AnalysisType 0 the loss is rate × DesignLife; otherwise it is the stored fixed loss.
        ''' Either way the result is halved. Example: 0.0075 over 50 years is 0.375, so each side
        ''' takes 0.1875, and a member wet on both sides in the splash band loses 0.375 in total. A
        ''' Type1 outside 0 to 2 gives 0.
        ''' </summary>
        Public Function ThickLoss(ByRef Type1 As Integer, ByRef MyXML As MyXML_Result, ByRef MyUnitDX As String) As Double
            Dim rValue As Double
            If AnalysisType = 0 Then
                Select Case Type1
                    Case 0 'splash zone
                        rValue = CorrosionRateSplashZone * DesignLife
                        MyXML.Add_TwoParameterMultiply("2 t", "loss.splash zone", Math.Round(CorrosionRateSplashZone, 10), , "Design", "life", Math.Round(rValue, 12), MyUnitDX)
                    Case 1 'intertidal zone 
                        rValue = CorrosionRateIntertidalZone * DesignLife
                        MyXML.Add_TwoParameterMultiply("2 t", "loss.intertidal zone", Math.Round(CorrosionRateIntertidalZone, 10), , "Design", "life", Math.Round(rValue, 12), MyUnitDX)
                    Case 2 'in soil
                        rValue = CorrosionRateSoil * DesignLife
                        MyXML.Add_TwoParameterMultiply("2 t", "loss.soil", Math.Round(CorrosionRateSoil, 10), , "Design", "life", Math.Round(rValue, 12), MyUnitDX)
                End Select
            Else
                Select Case Type1
                    Case 0 'splash zone
                        rValue = ThickLossSplashZone
                        MyXML.Add_SimpleEqual("2 t", "loss.splash zone", Math.Round(ThickLossSplashZone, 10), MyUnitDX & " user specified")
                    Case 1 'intertidal zone 
                        rValue = ThickLossIntertidalZone
                        MyXML.Add_SimpleEqual("2 t", "loss.intertidal zone", Math.Round(ThickLossIntertidalZone, 10), MyUnitDX & " user specified")
                    Case 2 'in soil
                        rValue = ThickLossSoil
                        MyXML.Add_SimpleEqual("2 t", "loss.soil", Math.Round(ThickLossSoil, 10), MyUnitDX & " user specified")
                End Select
            End If
            rValue *= 0.5   ' published corrosion rates are for total only, so take half the loss for one side
            MyXML.Add_SimpleEqual("t", "loss", Math.Round(rValue, 10), " taken as half because published rates are for total section loss on all sides")
            Return rValue
        End Function
        '==================================================================================================================
        Public Function ReturnAdjustedSteelBeam(ByRef BM As SteelBeam, ByRef EL As Double, ByRef ST As Stage, ByRef MyN As Integer, ByRef WallX As Double,
                                                ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, Optional ByVal PipeLossBothSides As Boolean = False) As SteelBeam
            ' Builds a corroded beam at elevation EL with the same per-side zone steps as
            ' TLossBothSides, then reshapes the section by its Type; changes to the zone logic
            ' there belong here too. BMnew starts as BM, and each Case multiplies or replaces its
            ' fields. Types whose Case has no code come back with their properties as given.
            Dim BMnew As SteelBeam = BM
            Dim tL, tR As Double
            Dim ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH As Double
            MyXML.Add_SimpleText("Water level and splash zone elevations on left side:")
            SetELWelevations(-1, MyN, ST, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, WallX)
            MyXML.Add_SimpleEqual("EL", "high.GWT.L", Math.Round(ELhighGWT, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "low.GWT.L", Math.Round(ELlowGWT, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "top.Splashzone.L", Math.Round(ELtopSPLASH, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "bot.Splashzone.L", Math.Round(ELbotSPLASH, 3), MyI.UnitL)
            tL = TLossOneSide(EL, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, MyXML, MyI.UnitL, "L", MyI.UnitD)

            MyXML.Add_SimpleText("Water level and splash zone elevations on right side:")
            SetELWelevations(1, MyN, ST, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, WallX)
            MyXML.Add_SimpleEqual("EL", "high.GWT.R", Math.Round(ELhighGWT, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "low.GWT.R", Math.Round(ELlowGWT, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "top.Splashzone.R", Math.Round(ELtopSPLASH, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("EL", "bot.Splashzone.R", Math.Round(ELbotSPLASH, 3), MyI.UnitL)
            tR = TLossOneSide(EL, ST.SurfaceR(0).Y, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, MyXML, MyI.UnitL, "R", MyI.UnitD)

            ' Both losses are zero when EL lies above each side's top splash elevation and soil,
            ' or when the chosen zones' rates or fixed losses are all zero; BM is then returned
            ' before any reshaping.
            If tL = 0.0 And tR = 0.0 Then
                Return BM
            End If
            Select Case BM.Type
                Case beamType.ChannelSection, beamType.WT_Section
                    ' Channel and WT sections: each flange loses twice a side loss, that is, the
                    ' full unhalved zone value, and the width shrinks by twice the larger side
                    ' loss. Example: bf = 100, tf = 10, tw = 8, D = 200 and tL = tR = 1 give
                    ' flanges 8, web 6, hI = 180, width 98, depth 196 and A = 8 × 98 × 2 + 180 × 6
                    ' = 2648.
                    Dim tFR = Math.Max(BM.tf - tL * 2, 0.0)
                    Dim tFL = Math.Max(BM.tf - tR * 2, 0.0)
                    MyXML.Add_TwoParameterSubtract("t", "f.final.L", "t", "f", "2 t", "loss.L", Math.Round(tFR, MyI.RoundDX + 1), MyI.UnitD)
                    MyXML.Add_TwoParameterSubtract("t", "f.final.R", "t", "f", "2 t", "loss.R", Math.Round(tFL, MyI.RoundDX + 1), MyI.UnitD)
                    Dim HeightL As Double
                    ' Only one web face is treated as exposed: the right-side loss when ST.DR_Side
                    ' is positive, otherwise the left.
                    If ST.DR_Side > 0 Then
                        HeightL = Math.Max(BM.tw - 2 * tR, 0.0)
                        MyXML.Add_TwoParameterSubtract("t", "w.final", "t", "w", "2 t", "loss.R", Math.Round(HeightL, MyI.RoundDX + 1), MyI.UnitD)
                    Else
                        HeightL = Math.Max(BM.tw - 2 * tL, 0.0)
                        MyXML.Add_TwoParameterSubtract("t", "w.final", "t", "w", "2 t", "loss.L", Math.Round(HeightL, MyI.RoundDX + 1), MyI.UnitD)
                    End If
                    ' hI is the clear height between flanges taken from the original section and
                    ' held fixed, so the new depth is hI plus the two new flange thicknesses.
                    Dim hI = BM.D - 2 * BM.tf
                    MyXML.Add_TwoParameterSubtract("T", "", "D", "i", "2 t", "f.i", Math.Round(hI, MyI.RoundDX), MyI.UnitD)
                    Dim bIntoR = BM.bf - 2 * Math.Max(tL, tR)
                    MyXML.Add_ThreeParameterMerge("b", "f.final", "b", "f", "", "-max", "(", "t", "loss.L", "", ",", "t", "loss.R", "", ")", Math.Round(bIntoR, MyI.RoundDX), MyI.UnitD)
                    Dim newD = hI + tFL + tFR
                    MyXML.Add_ThreeParameterAdd("D", "final", "T", "", "", "+", "t", "f.final.L", "", "+", "t", "f.final.R", "", Math.Round(newD, MyI.RoundDX), MyI.UnitD)

                    Dim NewA = tFR * bIntoR + hI * HeightL + tFL * bIntoR
                    MyXML.Add_FiveParameterAdd("A", "final", "b", "f.final", "", "", "t", "loss.R", "", "+", "T t", "w.final", "", "+", "b", "f.final", "", "", "t", "loss.L", "", Math.Round(NewA, MyI.RoundA), MyI.UnitA)

                    ' When the web or the area is gone, a new SteelBeam is returned with only
                    ' width, depth, the thinner flange and the area (floored at zero) set; its
                    ' other properties keep a new SteelBeam's defaults.
                    If HeightL = 0.0 Or NewA <= 0 Then
                        Dim BMlost As New SteelBeam
                        BMlost.bf = bIntoR
                        BMlost.D = newD
                        BMlost.tf = Math.Min(tFR, tFL)
                        BMlost.A = Math.Max(NewA, 0.0)
                        MyXML.Add_SimpleText("WARNING: ALL SECTION IS LOST DUE TO CORROSION")
                        Return BMlost
                    End If
                    ' Finds the centroid from the left face as the full newD × bIntoR rectangle
                    ' minus the gap beside the web, which is hI high, bIntoR - HeightL wide and
                    ' centred 0.5 hI + tFR from the left. Example numbers: (196 × 98 × 98 − 180 ×
                    ' 92 × 98) / 2648 = 98, mid-depth because both flanges are equal.
                    Dim xCL = (newD * bIntoR * 0.5 * newD - hI * (bIntoR - HeightL) * (0.5 * hI + tFR)) / NewA
                    MyXML.Add_FractionSimple("x", "centroid.fromLeft", "", "(D.final * b.f.final) * 0.5 * D.final - T * (b.f.final - tw.final) * (0.5 * T + t.loss.R)", "", "", "", "A", "final", "", "", Math.Round(xCL, MyI.RoundIX), MyI.UnitI)
                    ' Ixx sums the two flanges and the web, each as its own centroidal term plus
                    ' its area times the squared distance from xCL (parallel axis).
                    BMnew.Ixx = bIntoR * tFL ^ 3 / 12 + tFL * bIntoR * (newD - 0.5 * tFL - xCL) ^ 2 +
                                bIntoR * tFR ^ 3 / 12 + tFR * bIntoR * (xCL - 0.5 * tFR) ^ 2 +
                                HeightL * hI ^ 3 / 12 + (xCL - (tFR + 0.5 * hI)) ^ 2 * HeightL * hI
                    MyXML.Add_SimpleEqual("I", "xx.final", Math.Round(BMnew.Ixx, MyI.RoundDX), MyI.UnitI & " calculated about new centroid")
                    ' Keeps the smaller of the two extreme-fibre moduli, which is set by the face
                    ' farther from the centroid. Zxx is not rebuilt but scaled by the
                    ' new-to-original Sxx ratio.
                    BMnew.Sxx = Math.Min(BMnew.Ixx / (newD - xCL), BMnew.Ixx / xCL)
                    MyXML.Add_FractionOneByTwo("S", "xx.final", "I", "xx.final", "", "D", "final", "", "- x", "centroid.fromLeft", "", Math.Round(BMnew.Sxx, MyI.RoundDX), MyI.UnitD & " but smaller than Ixx.i by x.c")
                    BMnew.Zxx *= (BMnew.Sxx / BM.Sxx)
                    MyXML.Add_FractionTwoByOne("Z", "xx.final", "Z", "xx.init", "", "S", "xx.final", "", "S", "xx.init", "", Math.Round(BMnew.Zxx, MyI.RoundSX), MyI.UnitSxx)

                    ' Iyy adds the three rectangles about a common mid-width axis with no
                    ' parallel-axis terms. Syy divides by half the remaining width, and Zyy
                    ' follows Syy's ratio.
                    BMnew.Iyy = tFL * bIntoR ^ 3 / 12 + hI * HeightL ^ 3 / 12 + tFR * bIntoR ^ 3 / 12
                    MyXML.Add_SimpleEqual("I", "yy.final", "(t.loss.L x b.f.final^3)/12 + T tw.final^3/12 + (t2 x b.f.final^3)/12 = " & Math.Round(BMnew.Iyy, MyI.RoundIX), MyI.UnitI)
                    BMnew.Syy = BMnew.Iyy / (0.5 * bIntoR)
                    BMnew.Zyy *= (BMnew.Syy / BM.Syy)

                    BMnew.A = NewA
                    ' The stored flange thickness is the thinner of the two flanges.
                    BMnew.tf = Math.Min(tFR, tFL)
                    BMnew.tw = HeightL
                    BMnew.bf = bIntoR


                Case beamType.Round_Pipe  ' outer diameter taken to remain constant with length
                    ' Default pipe mode puts the average of the two side losses on the wall and
                    ' cuts the diameter by twice the wall drop. Example: D = 500, tP = 12 and tL =
                    ' tR = 1 give tP = 11 and D = 498. The Pipe helpers recompute every property
                    ' from diameter and wall thickness rather than scaling published values.
                    If PipeLossBothSides = False Then

                        Dim tNew = Math.Max(BM.tP - 0.5 * (tL + tR), 0.0)
                        MyXML.Add_ThreeParameterMerge("t", "pipe.final", "t", "p.i", "", "-", "0.5(", "t", "loss.L", "", "+", "t", "loss.R", "", ")", Math.Round(tNew, MyI.RoundDX), MyI.UnitD)
                        Dim D = BM.D - BM.tP * 2 + tNew * 2
                        MyXML.Add_ThreeParameterMerge("D", "pipe.final", "D", "p.i", "", "-", "2", "t", "p.i", "", "+", "t", "new", "", "", Math.Round(D, MyI.RoundDX), MyI.UnitD & " final diameter")
                        BMnew.Ixx = PipeI(D, tNew, 12, MyXML, "xx", MyI)
                        BMnew.Iyy = BMnew.Ixx
                        BMnew.Sxx = PipeSxx(D, tNew, 12, MyXML, "xx", MyI)
                        BMnew.Syy = BMnew.Sxx
                        BMnew.Zxx = PipeZ(D, tNew, 12, MyXML, "xx", MyI)
                        BMnew.Zyy = BMnew.Zxx
                        BMnew.A = PipeA(D, tNew, 12, MyXML, "xx", MyI)
                        BMnew.D = D
                        BMnew.tP = tNew
                        BMnew.J = PipeJ(D, tNew, 12)

                    Else
                        ' With PipeLossBothSides, the wall loses the full sum of both sides while
                        ' the diameter drops by that same sum; the example gives tP = 10 and D =
                        ' 498.
                        Dim tNew = Math.Max(BM.tP - (tL + tR), 0.0)
                        MyXML.Add_ThreeParameterMerge("t", "pipe.final", "t", "p.i", "", "-", "0.5(", "t", "loss.L", "", "+", "t", "loss.R", "", ")", Math.Round(tNew, MyI.RoundDX), MyI.UnitD)
                        Dim D = BM.D - (tL + tR)
                        MyXML.Add_ThreeParameterMerge("D", "pipe.final", "D", "p.i", "", "-", "(", "t", "loss.L", "", "+", "t", "Loss.R", "", ")", Math.Round(D, MyI.RoundDX), MyI.UnitD & " final diameter")
                        BMnew.Ixx = PipeI(D, tNew, 12, MyXML, "xx", MyI)
                        BMnew.Iyy = BMnew.Ixx
                        BMnew.Sxx = PipeSxx(D, tNew, 12, MyXML, "xx", MyI)
                        BMnew.Syy = BMnew.Sxx
                        BMnew.Zxx = PipeZ(D, tNew, 12, MyXML, "xx", MyI)
                        BMnew.Zyy = BMnew.Zxx
                        BMnew.A = PipeA(D, tNew, 12, MyXML, "xx", MyI)
                        BMnew.D = D
                        BMnew.tP = tNew
                        BMnew.J = PipeJ(D, tNew, 12)

                    End If


                ' Solid rounds, massive sections and square sections have empty cases, so they
                ' receive no reduction.
                Case beamType.Round_Solid

                Case beamType.Massive_Section, beamType.Square_Section
                Case beamType.Universal_Beam, beamType.WF_Section ' adjust all the section properties but keep the depths the same (dont remove plate thickness commonly removed from renewed sections)
                    ' Wide flange sections: depth and width lose the summed side losses, and each
                    ' plate loses half of that sum. Published A, Ixx, Iyy, Sxx, Syy, Zxx and Zyy
                    ' are scaled by the ratio of a simple box-minus-void model of the new shape to
                    ' the same model of the old one. Details in the published values are therefore
                    ' kept in proportion, and Z uses the S ratio. Example: tL = tR = 1 on D = 200
                    ' and bf = 100 give Dnew = 198, bfNew = 98 and plates 1 thinner.
                    Dim Dnew = BM.D - tL - tR
                    Dim bfNew = BM.bf - (tL + tR)
                    Dim tFnew = Math.Max(BM.tf - 0.5 * (tL + tR), 0.0)
                    Dim tWnew = Math.Max(BM.tw - 0.5 * (tL + tR), 0.0)
                    Dim tPnew = Math.Max(BM.tP - 0.5 * (tL + tR), 0.0)
                    Dim NewA = bfNew * Dnew - (Dnew - tFnew * 2) * (bfNew - tWnew * 2)
                    BMnew.A *= NewA / (BM.D * BM.bf - (BM.D - 2 * BM.tf) * (BM.bf - 2 * BM.tw))
                    Dim IxNew = bfNew * Dnew ^ 3 / 12 - (bfNew - tWnew * 2) * (Dnew - tFnew * 2) ^ 3 / 12
                    Dim IyNew = bfNew ^ 3 * Dnew / 12 - (bfNew - tWnew * 2) ^ 3 * (Dnew - tFnew * 2) / 12
                    Dim Ixorg = BM.bf * BM.D ^ 3 / 12 - (BM.bf - BM.tw * 2) * (BM.D - 2 * BM.tf) ^ 3 / 12
                    Dim Iyorg = BM.bf ^ 3 * BM.D / 12 - (BM.bf - BM.tw * 2) ^ 3 * (BM.D - 2 * BM.tf) / 12
                    BMnew.Ixx *= (IxNew / Ixorg)
                    BMnew.Iyy *= (IyNew / Iyorg)
                    BMnew.tw = tWnew
                    BMnew.tP = tPnew
                    Dim SxNew = bfNew * Dnew ^ 2 / 6 - (bfNew - tWnew * 2) * (Dnew - tFnew * 2) ^ 2 / 6
                    Dim SyNew = bfNew ^ 2 * Dnew / 6 - (bfNew - tWnew * 2) ^ 2 * (Dnew - tFnew * 2) / 6
                    Dim SxOrg = BM.bf * BM.D ^ 2 / 6 - ((BM.bf - BM.tw * 2) * (BM.D - 2 * BM.tf) ^ 2) / 6
                    Dim SyOrg = BM.bf ^ 2 * BM.D / 6 - (BM.bf - BM.tw * 2) ^ 2 * (BM.D - 2 * BM.tf) / 6

                    BMnew.Sxx *= (SxNew / SxOrg)
                    BMnew.Syy *= (SyNew / SyOrg)

                    BMnew.Zxx *= (SxNew / SxOrg)
                    BMnew.Zyy *= (SyNew / SyOrg)
                ' Select Case runs only the matching Case's body, so Built_Up, Welded_Plate_Girder
                ' and Joist get no adjustment and do not share the User_Section code below.
                Case beamType.Built_Up
                Case beamType.Welded_Plate_Girder
                Case beamType.Joist
                Case beamType.User_Section
                    ' User sections are rebuilt as a pipe. The height drops by the summed loss and
                    ' the thickness becomes half the new height, so the Pipe helpers see a filled
                    ' circle of diameter Hnew. Example: D = 100 with tL = tR = 1 gives a solid
                    ' circle of 98.
                    Dim tPnew = Math.Max(BM.tP - 0.5 * (tL + tR), 0.0)
                    Dim Hnew = BM.D - (tL + tR)
                    MyXML.Add_ThreeParameterMerge("D", "pipe.final", "D", "p.i", "", "-", "(", "t", "loss.L", "", "+", "t", "loss.R", "", ")", Math.Round(Hnew, MyI.RoundDX), MyI.UnitD & " final diameter")
                    tPnew = Hnew / 2
                    BMnew.Ixx = PipeI(Hnew, tPnew, 12, MyXML, "xx", MyI)
                    BMnew.Iyy = BMnew.Ixx
                    BMnew.Sxx = PipeSxx(Hnew, tPnew, 12, MyXML, "xx", MyI)
                    BMnew.Syy = BMnew.Sxx
                    BMnew.Zxx = PipeZ(Hnew, tPnew, 12, MyXML, "xx", MyI)
                    BMnew.Zyy = BMnew.Zxx
                    BMnew.A = PipeA(Hnew, tPnew, 12, MyXML, "xx", MyI)
                    BMnew.D = Hnew
                    BMnew.tP = tPnew
                    BMnew.J = PipeJ(Hnew, tPnew, 12)

                Case beamType.Square_Tube
                    Dim Dnew = BM.D - tL - tR
                    Dim bfNew = BM.bf - (tL + tR)
                    Dim AnewMult = bfNew * Dnew / (BM.D * BM.bf)
                    BMnew.A *= AnewMult
                    BMnew.Ixx *= ((Dnew / BM.D) ^ 3 * (bfNew / BM.bf))
                    BMnew.Iyy *= ((bfNew / BM.bf) ^ 3 * (Dnew / BM.D))
                    BMnew.Sxx *= ((Dnew / BM.D) ^ 2 * (bfNew / BM.bf))
                    BMnew.Syy *= ((bfNew / BM.bf) ^ 2 * (Dnew / BM.D))
                    BMnew.Zxx *= ((Dnew / BM.D) ^ 2 * (bfNew / BM.bf))
                    BMnew.Zyy *= ((bfNew / BM.bf) ^ 2 * (Dnew / BM.D))
                ' Any other type is returned without reduction.
                Case Else
            End Select

            Return BMnew
        End Function

        ''' <summary>
        ''' Corrects a combi wall's equivalent beam. King beams go through ReturnAdjustedSteelBeam.
        ''' The sheets become an equivalent beam over width 2 × b × ConvDX and are thinned through
        ''' AdjustSheetBeamProperties. The combined Ixx, Sxx and Zxx are then multiplied by the
        ''' ratio of corrected to uncorrected sums, with Zxx using the Sxx ratio. Example: nBeams =
        ''' 2, king Ixx 1000 corrected to 900 and sheet 200 to 160 give (1800 + 160) / (2000 + 200)
        ''' ≈ 0.891.
        ''' </summary>
        Public Function CombiWallReturnEquivalentBeam(ByRef BMequivalent As SteelBeam, ByRef SheetInit As SheetPile, ByRef EL As Double, ByRef ST As Stage,
                                                      ByRef MyN As Integer, ByRef WallX As Double, ByRef nBeams As Integer, ByRef KingBeam As SteelBeam,
                                                      ByRef SpaceWalls As Double, ByRef Esteel As Double, ByRef FySteel As Double,
                                                      ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As SteelBeam
            Dim BMequiv = BMequivalent
            MyXML.Add_SimpleText("Adjust king beam propetries for corrosion:")
            Dim KingBeamCorrectedForCorrosion = ReturnAdjustedSteelBeam(KingBeam, EL, ST, MyN, WallX, MyXML, MyI, False)
            Dim equivie = MOD_Walls.ReturnEquivalentBeamFromSheetPile(SheetInit, Esteel, FySteel, 2 * SheetInit.b * MyI.ConvDX, MyI, MOD_3D_Project.Project3D.UsePlasticSectionModulusForSheetPiles)
            Dim BMequivieCorroded = equivie
            MyXML.Add_SimpleText("Adjust equivalent sheet propetries for corrosion:")
            Dim Tloss As Double
            ' Zone elevations and losses are written to the report a second time here: once for
            ' the king beam and once for the sheets.
            AdjustSheetBeamProperties(BMequivieCorroded, EL, ST, MyN, SheetInit, Tloss, WallX, MyXML, MyI)
            Dim UnadjustedI = KingBeam.Ixx * nBeams + equivie.Ixx
            Dim UnadjustedSx = KingBeam.Sxx * nBeams + equivie.Sxx
            Dim comboI = KingBeamCorrectedForCorrosion.Ixx * nBeams + BMequivieCorroded.Ixx
            Dim comboSx = KingBeamCorrectedForCorrosion.Sxx * nBeams + BMequivieCorroded.Sxx
            MyXML.Add_TwoParameterAdd("I", "xx.final", "nBeams * I", "xx.kingBeam.final", "I", "xx.sheets.final", Math.Round(comboI, MyI.RoundIX), MyI.UnitI)
            MyXML.Add_TwoParameterAdd("S", "xx.final", "nBeams * S", "xx.kingBeam.final", "S", "xx.sheets.final", Math.Round(comboSx, MyI.RoundSX), MyI.UnitSxx)
            BMequiv.Ixx *= (comboI / UnadjustedI)
            BMequiv.Sxx *= (comboSx / UnadjustedSx)
            BMequiv.Zxx *= (comboSx / UnadjustedSx)
            MyXML.Add_FractionTwoByOne("I", "xx.comb.final", "", "I", "xx.comb.published", "I", "xx.final", "", "I", "xx.o", "", Math.Round(BMequiv.Ixx, MyI.RoundIX), MyI.UnitI)
            MyXML.Add_FractionTwoByOne("S", "xx.comb.final", "", "S", "xx.comb.published", "S", "xx.final", "", "S", "xx.o", "", Math.Round(BMequiv.Sxx, MyI.RoundSX), MyI.UnitSxx)
            MyXML.Add_FractionTwoByOne("Z", "xx.comb.final", "", "Z", "xx.comb.published", "Z", "xx.final", "", "Z", "xx.o", "", Math.Round(BMequiv.Zxx, MyI.RoundSX), MyI.UnitSxx)
            Return BMequiv

        End Function
    End Class

End Module

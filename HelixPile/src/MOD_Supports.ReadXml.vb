' Restores one support's settings from a saved XML fragment. ReadXML walks the element list once
' and copies each recognised element's text into the field of the same name. A StageParameters
' block sizes every per-stage array from nStages and then fills those arrays from its
' StageParameter elements in document order. Soil-reinforcement stage data and the footing pile
' are passed to their own readers. At the end, the soil-reinforcement list is padded so it has an
' entry for every stage slot in IsActive.
Imports System.Math
Imports HelixPile.DGN8.CreateDGNClass
Imports ImageOutputLib
Imports Elegant.Ui
Imports Microsoft.Office.Interop

Partial Module MOD_Supports
    Partial Public Class Support


#Region "IO"
        ''' <summary>
        ''' Takes the child elements of one saved support and copies their values onto the current
        ''' instance. Element names are matched exactly, including case, against LocalName. Any
        ''' unmatched element is skipped without error, so older or newer files with extra tags
        ''' still load. Fields with no element in the file keep whatever value they already had. The
        ''' method does not reset the object first.
        ''' </summary>
        Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            Dim I As Integer
            'Look through all elements in xml node
            For Each setting As System.Xml.XmlNode In wn
                ' Matching on LocalName ignores any namespace prefix, so a prefixed element with
                ' the same local name still lands in the same case.
                Select Case (setting.LocalName)
                    Case "Tag"
                        ' Most cases assign InnerText, a string, straight to the field. Where the
                        ' field is not a string, Visual Basic's implicit conversion parses the
                        ' text. Text that cannot be converted raises an InvalidCastException and
                        ' stops the whole load part-way.
                        Tag = setting.InnerText

                    Case "Angle"
                        Angle = setting.InnerText
                    Case "AnglePlane"
                        AnglePlane = setting.InnerText
                    Case "AllowAutoLength"
                        ' AutoLength is filled by a helper rather than by direct assignment. If
                        ' this element comes before StageParameters, the later ReDim Preserve
                        ' keeps these values up to the new length. Any AutoLength entries inside a
                        ' StageParameter then overwrite them slot by slot.
                        ReadBooleanArrayFromXML(setting, AutoLength)
                    Case "AllowTension"
                        AllowTension = setting.InnerText
                    Case "StrutSectionType"
                        StrutSectionType = setting.InnerText

                    Case "ReleaseSlabVerticalEnds"
                        ReleaseSlabVerticalEnds = setting.InnerText
                    Case "ReleaseEndReaction"
                        ReleaseEndReaction = setting.InnerText


                        'crosssection props.
                    Case "EA"
                        EA = setting.InnerText
                    Case "EI"
                        EI = setting.InnerText
                    Case "ename"
                        ename = setting.InnerText

                        'springs
                    Case "BaseSpringMethod"
                        BaseSpringMethod = setting.InnerText
                    Case "BaseSubgradeReaction"
                        BaseSubgradeReaction = setting.InnerText


                    Case "FSP_MAX"
                        FSP_MAX = setting.InnerText
                    Case "FSP_MIN"
                        FSP_MIN = setting.InnerText
                    Case "Index"
                        Index = setting.InnerText
                    Case "IsPile"
                        ' The flag fields use CBool explicitly. Text such as "True" or "False"
                        ' converts, while other words throw. Numeric text converts by value, so
                        ' "0" gives False and "1" gives True.
                        IsPile = CBool(setting.InnerText)

                    Case "IsPermanent"
                        IsPermanent = CBool(setting.InnerText)

                    Case "IsSlave"
                        IsSlave = CBool(setting.InnerText)

                    Case "IsHelicalAnchor"
                        IsHelicalAnchor = CBool(setting.InnerText)
                    Case "kROT"
                        kROT = setting.InnerText

                    Case "kT"
                        kT = setting.InnerText

                    Case "Kx"
                        Kx = setting.InnerText

                    Case "Lfix"
                        Lfix = setting.InnerText

                    Case "Lfree"
                        Lfree = setting.InnerText

                    Case "LuH"
                        LuH = setting.InnerText

                    Case "LuV"
                        LuV = setting.InnerText

                    Case "Rmax"
                        Rmax = setting.InnerText

                    Case "Rmin"
                        Rmin = setting.InnerText

                    Case "S"
                        S = setting.InnerText

                    Case "Type"
                        Type = setting.InnerText

                    Case "UseCustomUnbraced"
                        UseCustomUnbraced = setting.InnerText
                    Case "UseElastoPlastic"
                        UseElastoPlastic = setting.InnerText

                    Case "WallIndex"
                        WallIndex = setting.InnerText

                    Case "WallIndexEnd"
                        WallIndexEnd = setting.InnerText

                    Case "X"
                        X = setting.InnerText

                    Case "Z"
                        Z = setting.InnerText
                    Case "Rfix"
                        Rfix = setting.InnerText
                    Case "MomentEffective"
                        MomentEffective = setting.InnerText
                    Case "WaleBeamIndex"
                        WaleBeamIndex = setting.InnerText

                    Case "WaleBeamIndexEnd"
                        WaleBeamIndexEnd = setting.InnerText

                    Case "MatIndex"
                        MatIndex = setting.InnerText

                    Case "UseMaterialStiff"
                        UseMaterialStiff = setting.InnerText

                    Case "MatType"
                        MatType = setting.InnerText

                    Case "ELPL_stiff"
                        ELPL_stiff = setting.InnerText


                    Case "Position"
                        Position = setting.InnerText

                    Case "IsConnectedToHeelBlock"
                        IsConnectedToHeelBlock = setting.InnerText

                    Case "HeelBlockConnectionIndex"
                        HeelBlockConnectionIndex = setting.InnerText

                    Case "BetaTemp"
                        BetaTemp = setting.InnerText

                    Case "AdjustStiffness"
                        AdjustStiffness = setting.InnerText

                    Case "StiffAdjustPercent"
                        StiffAdjustPercent = setting.InnerText

                    Case "SharedSupportIndex"
                        SharedSupportIndex = setting.InnerText

                    Case "ShareReactionload"
                        ShareReactionload = setting.InnerText

                    Case "MinEccentricity"
                        MinEccentricity = setting.InnerText

                    Case "MinEccentricityY"
                        MinEccentricityY = setting.InnerText

                    Case "IncludeSecondaryPY"
                        IncludeSecondaryPY = setting.InnerText
                    Case "MSE_ConnectionStrengthType"
                        MSE_ConnectionStrengthType = setting.InnerText
                    Case "MSE_ConnectionPercent"
                        MSE_ConnectionPercent = setting.InnerText
                    Case "MSE_ConnectionStrengthUser"
                        MSE_ConnectionStrengthUser = setting.InnerText


                    Case "StageParameters"
                        ' Both locals are re-initialised each time a StageParameters element is
                        ' met. A second block therefore starts counting its StageParameter
                        ' elements from slot zero again.
                        Dim nStages As Integer
                        Dim EstagePAram As Integer = -1 'Therefore \first parameter\ will have index zero
                        ' The order of children matters here. nStages must come before any
                        ' StageParameter, because the arrays are sized only in that case. Without
                        ' it, the StageParameter values are written into arrays sized by earlier
                        ' state.
                        For Each lev1 As System.Xml.XmlNode In (setting.ChildNodes)
                            Select Case lev1.LocalName
                                Case "nStages"
                                    ' nStages is an upper bound, not a count. ReDim x(n) creates
                                    ' indices 0 to n. For example, nStages = 3 gives four slots,
                                    ' 0..3, in every per-stage array.
                                    nStages = lev1.InnerText
                                    ' This first ReDim has no Preserve, so any IsActive values
                                    ' already held are discarded and the array starts all False.
                                    ' The later ReDim Preserve of IsActive, at the same size,
                                    ' keeps that cleared state.
                                    ReDim IsActive(nStages)
                                    ' The other arrays use Preserve, so existing entries up to the
                                    ' new bound survive. Shrinking drops the higher slots, and
                                    ' growing adds default values (zero, False or Nothing).
                                    ' Prestress is also preserved twice at the same size, with no
                                    ' further effect.
                                    ReDim Preserve AutoLength(nStages)
                                    ReDim Preserve Fx(nStages)
                                    ReDim Preserve FxBasic(nStages)
                                    ReDim Preserve RmaxDYNAMIC(nStages) : ReDim Preserve RminDYNAMIC(nStages)

                                    ReDim Preserve FxST(nStages)
                                    ReDim Preserve FxEND(nStages)
                                    ReDim Preserve Prestress(nStages)
                                    ReDim Preserve IsActive(nStages)
                                    ReDim Preserve IsFixedatEnd(nStages)
                                    ReDim Preserve IsFixedatWall(nStages)
                                    ReDim Preserve IsPrestressed(nStages)

                                    ReDim Preserve Pall(nStages)
                                    ReDim Preserve Pthermal(nStages)
                                    ReDim Preserve PallGEO(nStages)
                                    ReDim Preserve PallSTR(nStages)
                                    ReDim Preserve Prestress(nStages)

                                    ReDim Preserve Pult(nStages)
                                    ReDim Preserve PultGEO(nStages)
                                    ReDim Preserve PultSTR(nStages)

                                    ReDim Preserve ResultsExist(nStages)
                                    ReDim Preserve StressCheck(nStages)

                                    ReDim Preserve wL(nStages)

                                    ReDim Preserve ThermalE(nStages)


                                    ReDim Preserve TreatSlabAsPlug(nStages)

                                    ReDim Preserve PaccidentH(nStages)
                                    ReDim Preserve PaccidentY(nStages)

                                    ReDim Preserve Temperature(nStages)
                                Case "StageParameter"
                                    ' Each StageParameter takes the next slot in document order,
                                    ' not a stage number from the file. If there are more
                                    ' StageParameter elements than nStages + 1, the write past the
                                    ' upper bound throws IndexOutOfRangeException.
                                    EstagePAram = EstagePAram + 1
                                    ' Inside one stage, only the elements present are written. A
                                    ' missing child leaves that slot at the value from the ReDim,
                                    ' or at the value preserved from before.
                                    For Each lev2 As System.Xml.XmlNode In (lev1.ChildNodes)
                                        Select Case lev2.LocalName
                                            Case "AutoLength"
                                                ' Per-stage flags go through CBool. The numeric
                                                ' stage values rely on implicit conversion, as the
                                                ' top-level fields do.
                                                AutoLength(EstagePAram) = CBool(lev2.InnerText)
                                            Case "Fx"
                                                Fx(EstagePAram) = lev2.InnerText

                                            Case "FxBasic"
                                                FxBasic(EstagePAram) = lev2.InnerText

                                            Case "FxST"
                                                FxST(EstagePAram) = lev2.InnerText
                                            Case "FxEND"
                                                FxEND(EstagePAram) = lev2.InnerText
                                            Case "Prestress"
                                                Prestress(EstagePAram) = lev2.InnerText
                                            Case "IsActive"
                                                IsActive(EstagePAram) = CBool(lev2.InnerText)
                                            Case "IsFixedatEnd"
                                                IsFixedatEnd(EstagePAram) = CBool(lev2.InnerText)

                                            Case "IsFixedatWall"
                                                IsFixedatWall(EstagePAram) = CBool(lev2.InnerText)
                                            Case "IsPrestressed"
                                                IsPrestressed(EstagePAram) = CBool(lev2.InnerText)

                                            Case "Pall"
                                                Pall(EstagePAram) = lev2.InnerText
                                            Case "Pthermal"
                                                Pthermal(EstagePAram) = lev2.InnerText

                                            Case "PallGEO"
                                                PallGEO(EstagePAram) = lev2.InnerText
                                            Case "PallSTR"
                                                PallSTR(EstagePAram) = lev2.InnerText


                                            Case "Pult"
                                                Pult(EstagePAram) = lev2.InnerText
                                            Case "PultGEO"
                                                PultGEO(EstagePAram) = lev2.InnerText
                                            Case "PultSTR"
                                                PultSTR(EstagePAram) = lev2.InnerText

                                            Case "ResultsExist"
                                                ResultsExist(EstagePAram) = CBool(lev2.InnerText)
                                            Case "StressCheck"
                                                StressCheck(EstagePAram) = lev2.InnerText
                                            Case "wL"
                                                wL(EstagePAram) = lev2.InnerText
                                            Case "ThermalE"
                                                ThermalE(EstagePAram) = lev2.InnerText
                                            Case "TreatSlabAsPlug"
                                                TreatSlabAsPlug(EstagePAram) = CBool(lev2.InnerText)
                                            Case "PaccidentH"
                                                PaccidentH(EstagePAram) = lev2.InnerText
                                            Case "PaccidentY"
                                                PaccidentY(EstagePAram) = lev2.InnerText

                                            Case "Temperature"
                                                Temperature(EstagePAram) = lev2.InnerText
                                        End Select
                                    Next
                            End Select
                        Next
                    Case "SoilReinfStageParam"
                        ' Each SoilReinfStageParam element becomes a new object that reads its own
                        ' children. It is appended, so the list order follows document order. The
                        ' list is not cleared first, so reading into an object that already holds
                        ' entries adds to them.
                        Dim loadstageparam As New SoilReinforcementStageParameters
                        loadstageparam.ReadXML((setting.ChildNodes))
                        SoilReinfStageParam.Add(loadstageparam)
                    Case "FootingPile"

                        ' The footing pile is handed the whole element rather than its child list,
                        ' so its reader walks the children itself.
                        MyPile.ReadFromXML(setting)

                End Select
            Next
            ' IsActive must be allocated by now, either by the nStages step or earlier, or
            ' GetUpperBound fails. Its upper bound is taken as the last stage index that needs
            ' soil-reinforcement data.
            Dim LastActiveStage As Integer = IsActive.GetUpperBound(0)
            ' Padding happens only when the list has fewer entries than there are stage slots. For
            ' example, with bound 3, a list of four or more entries is left as it is.
            If SoilReinfStageParam.Count - 1 < LastActiveStage Then
                ' The loop starts at Count - 1, so it adds LastActiveStage - Count + 2 default
                ' entries. For example, Count 2 and bound 3 runs I = 1..3, adds three entries and
                ' gives five. Count 0 and bound 3 runs I = -1..3, adds five entries and also gives
                ' five.
                For I = SoilReinfStageParam.Count - 1 To LastActiveStage
                    SoilReinfStageParam.Add(New SoilReinforcementStageParameters)
                Next
            End If
        End Sub


#End Region

    End Class


End Module

' Rebuilds a design section from an XML node by resetting key fields, then handling each child
' element by its local name, either assigning its text to a field or passing it to a reader
' helper. Elements are handled in document order, so a later element can override an earlier one.
' Water data is collected in a local list and copied onto the stages only when the Stages element
' is handled. After the loop, the code fills in defaults, positions footing piles, sets missing
' water densities and computes footing loads.
Imports HelixPile.MOD_DesignSection

Partial Module MOD_DesignSection


    Partial Public Class DesignSection

        ''' <summary>
        ''' Field values come from InnerText through Visual Basic's implicit conversion to each
        ''' field's type, so text that cannot convert raises an exception partway through the load.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As Xml.XmlNode)

            ' These resets give elements that are absent from the XML a known value, since the
            ' loop only assigns fields whose elements it finds.
            CalculationState = 0
            SPTindex = -1
            TorqueFactorProfile = 0
            CPTindex = -1
            Footings.Clear()
            ' Starts at 1.0 and becomes 3.0 for SI projects when ProjectInfo is read; a ViewWidth
            ' element overrides either value if it comes later in the document.
            ViewWidth = 1.0
            ' Holds water data read from the WaterData element until the stages exist to receive
            ' it.
            Dim WaterData As New List(Of MODwater.GroundWaterStageData)
            Dim StIndex As Integer = 0
            ' StIndex is 0 at this call; the same variable later holds the last stage index that
            ' receives buffered water data.
            SetNumberOfWalls(StIndex)

            For Each xn As Xml.XmlNode In XL.ChildNodes

                Select Case xn.LocalName
                    Case "Name"
                        Name = xn.InnerText
                    Case "AngleFromY"
                        AngleFromY = xn.InnerText
                    Case "Nstages"
                        Nstages = xn.InnerText
                    Case "ProjectInfo"

                        ' MyInfo is set to the parsed ProjectInfo before SetDefaultGlobal, which
                        ' receives both GlobalXY and MyInfo.
                        MODprojectInfo.ProjectInfoFromXML(xn, ProjectInfo)
                        MyInfo = ProjectInfo
                        Call SetDefaultGlobal(GlobalXY, MyInfo)

                        If ProjectInfo.UnitSystem = eUnitSystem.SI Then
                            ViewWidth = 3.0
                        End If
                    Case "UseRightWall"
                        UseRightWall = xn.InnerText
                    Case "WaterData"
                        ' The reader gets the first staging's Water object and the local WaterData
                        ' list; the list is applied to stages in the Stages case.
                        ReadAllWaterDataFromXML(xn, Staging(0).Water, Me, WaterData)

                    Case "HelicalPiles" : Call ReadAllHelicalPilesFromXML(xn)
                    Case "MyLoads" : Call ReadAllLoadGroupsFromXML(xn)
                    Case "MyLoadsTrap" : Call readAllLoadGroupsTrapFromXML(xn)

                        '---depracated------------------
                    Case "MySteelCode" : MySteelCode = xn.InnerText
                    ' The older steel-named tags write the same support code fields as the newer
                    ' concrete-named tags below, so whichever of the two appears later in the
                    ' document sets the value.
                    Case "MySupportSteelCodeALL" : MySupportConcCodeALL = xn.InnerText
                    Case "MySupportSteelCodeULT" : MySupportConcCodeULT = xn.InnerText
                    Case "UseServiceConcreteCodeIfApplicable" : UseServiceConcreteCodeIfApplicable = xn.InnerText
                    Case "TimberDesignCode" : TimberCodeIndex = xn.InnerText
                    '-------------------------------


                    Case "SteelCodeIndex" : SteelCodeIndex = xn.InnerText '  New
                    Case "ConcCodeIndex" : ConcCodeIndex = xn.InnerText '  New

                    Case "MySupportConcCodeALL" : MySupportConcCodeALL = xn.InnerText
                    Case "MySupportConcCodeULT" : MySupportConcCodeULT = xn.InnerText


                    Case "BoringIndex" : BoringIndex = xn.InnerText
                    Case "SPTIndex" : SPTindex = xn.InnerText
                    Case "DCP_Index" : DCP_Index = xn.InnerText

                    Case "Auto_Redesign_Supports" : Auto_Redesign_Supports = xn.InnerText
                    Case "Auto_SoilKp" : Auto_SoilKp = xn.InnerText
                    Case "Auto_SoilKp_Caquot" : Auto_SoilKp_Caquot = xn.InnerText
                    Case "Auto_SoikKo_Paratie" : Auto_SoikKo_Paratie = xn.InnerText
                    Case "STAT_nITER" : STAT_nITER = xn.InnerText
                    Case "STAT_Confidence" : STAT_Confidence = xn.InnerText
                    Case "STAT_Use" : STAT_Use = xn.InnerText
                    Case "STAT_AutoSTRconfidence" : STAT_AutoSTRconfidence = xn.InnerText

                    Case "ControlESP" : ControlESP = xn.InnerText
                    Case "UseSoilBonds" : UseSoilBonds = xn.InnerText
                    Case "SizeStandard" : SizeStandard = xn.InnerText
                    Case "CopyParatieDirectory" : CopyParatieDirectory = xn.InnerText

                    Case "StackDiagramsTypeL" : StackDiagramsTypeL = xn.InnerText
                    Case "StackDiagramsTypeR" : StackDiagramsTypeR = xn.InnerText
                    Case "LinkToDesignSection" : LinkToDesignSection = xn.InnerText
                    Case "LinkIndex" : LinkIndex = xn.InnerText
                    Case "IncludeInReport" : IncludeInReport = xn.InnerText
                    Case "UseLoadCombination" : UseLoadCombination = xn.InnerText
                    Case "LoadCombinationIndex" : LoadCombinationIndex = xn.InnerText
                    Case "OptionSolveUntilStage" : OptionSolveUntilStage = xn.InnerText
                    Case "OptionSolveUntilStageNumber" : OptionSolveUntilStageNumber = xn.InnerText
                    Case "DoNotPerformStructuralDesign" : DoNotPerformStructuralDesign = xn.InnerText
                    Case "ExamineHighSeismicReinfRequire" : ExamineHighSeismicReinfRequire = xn.InnerText
                    Case "Crack_AllowWidth_ShortTerm" : Crack_AllowWidth_ShortTerm = xn.InnerText
                    Case "Crack_AllowWidth_LongTerm" : Crack_AllowWidth_LongTerm = xn.InnerText


                    Case "UseCustomLineMode" : UseCustomLineMode = xn.InnerText
                    Case "LayerLineData" : ReadAllLayerLinesFromXML(xn)
                    Case "PorePressureLineData" : ReadAllPorePressureLinesFromXML(xn)
                    Case "UserDrivingSide" : UserDrivingSide = xn.InnerText

                    Case "ProblemType" : ProblemType = xn.InnerText
                    Case "OptionNoTension" : OptionNoTension = xn.InnerText
                    Case "UpdateSuAtEveryStage" : UpdateSuAtEveryStage = xn.InnerText
                    Case "CustomSoilLineTablePosition" : CustomSoilLineTablePosition = xn.InnerText

                    Case "UseCustomResultAxisElevation" : UseCustomResultAxisElevation = xn.InnerText
                    Case "CustomAxisElevationDifference" : CustomAxisElevationDifference = xn.InnerText

                    Case "Stages"
                        ReadAllStagesFromXML(xn)
                        ' Loads are calculated as soon as the stages are read, so they reflect
                        ' only the elements handled up to this point.
                        CalculateAllLoads()

                        ' The buffered water data is copied only when WaterData came before Stages
                        ' in the document; otherwise the list is still empty here.
                        If WaterData.Count > 0 Then
                            ' Limits the copy to the shorter list. With 5 stages and 3 water
                            ' entries, StIndex = Min(4, 2) = 2, so stages 0 to 2 receive data and
                            ' stages 3 and 4 keep their own water.
                            StIndex = Math.Min(Stages().Count - 1, WaterData.Count - 1)
                            For i = 0 To StIndex
                                WaterData(i).CopyTo(Stages(i).Water, True, True)
                            Next
                        End If


                    Case "TorqueFactorProfile"
                        TorqueFactorProfile = xn.InnerText
                    Case "PerformTorque"
                        PerformTorqueAnalysis = xn.InnerText
                    Case "CPTindex"
                        CPTindex = xn.InnerText

                    Case "Surcharges" : ReadAllSurchargesToXML(xn)
                    Case "DaldaDexanalysisMode"
                        DaldaDexanalysisMode = xn.InnerText

                    Case "ViewY" : ViewY = xn.InnerText
                    Case "ViewWidth" : ViewWidth = xn.InnerText
                    Case "ModelType" : ModelType = xn.InnerText
                    Case "meshrefinement" : meshrefinement = xn.InnerText
                    Case "userMesh" : userMesh = xn.InnerText
                    Case "meshNpilePY" : meshNpilePY = xn.InnerText

                    Case "meshNpileFEM" : meshNpileFEM = xn.InnerText
                    Case "meshSoilFEM" : meshSoilFEM = xn.InnerText
                    Case "meshraftFEM" : meshraftFEM = xn.InnerText

                    Case "SuProfileTags" : MOD_XML.ReadStringListFromXML(xn, SuProfileTags)
                    Case "FootingData" : ReadAllFootingsFromXML(xn)

                End Select
            Next

            ' A stored ULT support code of 0 is replaced with 6 after all elements have been read.
            If MySupportConcCodeULT = 0 Then MySupportConcCodeULT = 6


            ' Footings is cleared at the start, so this pass only touches footings added by the
            ' FootingData element. It resets their pile coordinates against the 3D project.
            For Each Fi As MOD_Footings.Footing In Footings
                Fi.ResetPileXYZ(MOD_3D_Project.Project3D)
                For Each pi As MOD_Footings.FootingPile In Fi.Piles
                    ' Only helical piles have plate positions regenerated, using the 3D project's
                    ' helical anchor data.
                    If pi.MyPile.IsHelical() Then
                        pi.MyPile.MyPile.GeneratePlatePositions(True, MOD_3D_Project.Project3D.HelicalAnchors)
                    End If
                Next
            Next

            For i = 0 To Staging.Count - 1
                ' A water unit weight of 0 is filled in from WaterSetDensity, using the
                ' ProjectInfo loaded above.
                If Staging(i).Water.g = 0 Then
                    Staging(i).Water.g = MODwater.WaterSetDensity(0, ProjectInfo)
                End If
            Next

            ' Runs last, after pile positions and water densities have been set.
            Call CalculateFootingLoads()

        End Sub

    End Class
End Module

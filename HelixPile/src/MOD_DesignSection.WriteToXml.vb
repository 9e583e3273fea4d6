' Serializes one design section into an already open XmlWriter as a single DesignSection element
' that holds scalar settings, view and mesh options, and the nested output of helper writers for
' water, helical piles, load groups, layer lines, pore pressure lines, Su profile tags, stages,
' surcharges and footings. The helpers are called in between the scalar writes, so their content
' lands inside the element in call order. The caller supplies a writer positioned where an element
' may start and the section's index. The method closes only the element it opens.
Option Strict Off
Option Explicit On

Imports DeepEx
Imports MathNet.Numerics
Imports System.Xml
Imports DeepEx.Utilities.MOD_XML

Partial Module MOD_DesignSection

    Partial Public Class DesignSection









        ' view settings

        'write the section to xml file
        Public Sub WriteToXml(ByRef X As XmlWriter, ByRef DSindex As Integer)

            ' write to xml file
            On Error Resume Next

            ' Any write that raises an error is skipped under On Error Resume Next, so the
            ' following fields are still attempted. This start element is closed by
            ' WriteEndElement at the end of the method, and every child below nests inside it.
            X.WriteStartElement("DesignSection")
            ' The caller's DSindex becomes the ID attribute. It is passed ByRef but is only read
            ' here.
            X.WriteAttributeString("ID", DSindex.ToString)
            X.WriteElementString("Name", Me.Name)
            ' Non-string values such as numbers and flags reach WriteElementString through the
            ' implicit conversion allowed by Option Strict Off. Numbers are therefore formatted
            ' with the current culture's rules.
            X.WriteElementString("AngleFromY", Me.AngleFromY)

            X.WriteElementString("Nstages", Me.Nstages)


            ' The shared helper writes ProjectInfo as a child element named "Info".
            ProjectInfoToXML(X, ProjectInfo, "Info")

            X.WriteElementString("UseRightWall", Me.UseRightWall)

            ' Each collection helper writes into the still-open DesignSection element, so its
            ' output sits between Nstages-related scalars and the code settings that follow.
            Call WriteAllWaterToXML(X)
            Call WriteAllHelicalPilesToXML(X)
            Call WriteAllLoadGroupsToXML(X)


            X.WriteElementString("MySteelCode", Me.MySteelCode)
            X.WriteElementString("MySupportSteelCodeALL", Me.MySupportConcCodeALL)
            X.WriteElementString("MySupportSteelCodeULT", Me.MySupportConcCodeULT)
            X.WriteElementString("UseServiceConcreteCodeIfApplicable", Me.UseServiceConcreteCodeIfApplicable)
            ' Tag names are fixed strings and do not always match the property they hold, for
            ' example TimberDesignCode holds TimberCodeIndex. Anything reading these elements must
            ' go by the tag name.
            X.WriteElementString("TimberDesignCode", Me.TimberCodeIndex)
            X.WriteElementString("SteelCodeIndex", Me.SteelCodeIndex)
            X.WriteElementString("ConcCodeIndex", Me.ConcCodeIndex)

            X.WriteElementString("MySupportConcCodeALL", Me.MySupportConcCodeALL)
            X.WriteElementString("MySupportConcCodeULT", Me.MySupportConcCodeULT)
            X.WriteElementString("BoringIndex", Me.BoringIndex)
            X.WriteElementString("SPTIndex", Me.SPTindex)
            X.WriteElementString("DCP_Index", Me.DCP_Index)

            X.WriteElementString("Auto_Redesign_Supports", Me.Auto_Redesign_Supports)
            X.WriteElementString("Auto_SoilKp", Me.Auto_SoilKp)
            X.WriteElementString("Auto_SoilKp_Caquot", Me.Auto_SoilKp_Caquot)
            X.WriteElementString("Auto_SoikKo_Paratie", Me.Auto_SoikKo_Paratie)

            X.WriteElementString("STAT_nITER", Me.STAT_nITER)
            X.WriteElementString("STAT_Confidence", Me.STAT_Confidence)
            X.WriteElementString("STAT_Use", Me.STAT_Use)
            X.WriteElementString("STAT_AutoSTRconfidence", Me.STAT_AutoSTRconfidence)

            X.WriteElementString("ControlESP", Me.ControlESP)
            X.WriteElementString("UseSoilBonds", Me.UseSoilBonds)

            X.WriteElementString("SizeStandard", Me.SizeStandard)
            X.WriteElementString("CopyParatieDirectory", Me.CopyParatieDirectory)

            X.WriteElementString("StackDiagramsTypeL", Me.StackDiagramsTypeL)
            X.WriteElementString("StackDiagramsTypeR", Me.StackDiagramsTypeR)

            X.WriteElementString("LinkToDesignSection", Me.LinkToDesignSection)
            X.WriteElementString("LinkIndex", Me.LinkIndex)

            X.WriteElementString("IncludeInReport", Me.IncludeInReport)

            X.WriteElementString("UseLoadCombination", Me.UseLoadCombination)
            X.WriteElementString("LoadCombinationIndex", Me.LoadCombinationIndex)

            X.WriteElementString("OptionSolveUntilStage", Me.OptionSolveUntilStage)
            X.WriteElementString("OptionSolveUntilStageNumber", Me.OptionSolveUntilStageNumber)
            X.WriteElementString("DoNotPerformStructuralDesign", Me.DoNotPerformStructuralDesign)
            X.WriteElementString("ExamineHighSeismicReinfRequire", Me.ExamineHighSeismicReinfRequire)

            X.WriteElementString("Crack_AllowWidth_ShortTerm", Me.Crack_AllowWidth_ShortTerm)
            X.WriteElementString("Crack_AllowWidth_LongTerm", Me.Crack_AllowWidth_LongTerm)

            X.WriteElementString("UseCustomLineMode", Me.UseCustomLineMode)
            ' Layer lines and pore pressure lines are written directly after the UseCustomLineMode
            ' flag, inside the same element.
            Call WriteAllLayerLinesToXML(X)
            Call WriteAllPorePressureLinesToXML(X)

            X.WriteElementString("UserDrivingSide", Me.UserDrivingSide)
            X.WriteElementString("ProblemType", Me.ProblemType)
            X.WriteElementString("OptionNoTension", Me.OptionNoTension)

            X.WriteElementString("UpdateSuAtEveryStage", Me.UpdateSuAtEveryStage)

            X.WriteElementString("CustomSoilLineTablePosition", Me.CustomSoilLineTablePosition)
            X.WriteElementString("UseCustomResultAxisElevation", Me.UseCustomResultAxisElevation)
            X.WriteElementString("CustomAxisElevationDifference", Me.CustomAxisElevationDifference)

            X.WriteElementString("IncludeInReport", Me.IncludeInReport)
            X.WriteElementString("TorqueFactorProfile", Me.TorqueFactorProfile)
            X.WriteElementString("PerformTorque", Me.PerformTorqueAnalysis)
            X.WriteElementString("CPTindex", Me.CPTindex)

            X.WriteElementString("DaldaDexanalysisMode", Me.DaldaDexanalysisMode)

            'write views
            X.WriteElementString("ViewY", Me.ViewY)
            ' ViewY and ViewWidth hold the stored view position and width for this section.
            X.WriteElementString("ViewWidth", Me.ViewWidth)

            ' These elements store the mesh refinement and the user mesh setting. The pile, soil
            ' and raft element counts follow.
            X.WriteElementString("meshrefinement", Me.meshrefinement)
            X.WriteElementString("userMesh", Me.userMesh)
            X.WriteElementString("meshNpilePY", Me.meshNpilePY)
            X.WriteElementString("meshNpileFEM", Me.meshNpileFEM)
            X.WriteElementString("meshSoilFEM", Me.meshSoilFEM)
            X.WriteElementString("meshraftFEM", Me.meshraftFEM)

            ' write the suprofile tags 
            WriteStringListToXML(X, "SuProfileTags", Me.SuProfileTags, "list")


            ' ModelType is written before the stage, surcharge and footing collections, so it
            ' precedes them in the output.
            X.WriteElementString("ModelType", Me.ModelType)

            'model stages
            WriteAllStagesToXML(X)

            'surcharge
            WriteAllSurchargesToXML(X)

            'write all footings
            WriteAllFootingsToXML(X)


            ' Closes DesignSection, balancing the start element. If it were dropped, the next
            ' section or the closing of a parent element would nest incorrectly.
            X.WriteEndElement()

        End Sub




    End Class

End Module

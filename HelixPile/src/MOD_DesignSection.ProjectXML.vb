' Saves and restores the whole project as one "HelixProject" XML element. WriteProjectToXML writes
' each part of the shared module-level project state in a fixed order by handing the writer to
' per-type serializers. GetFromXML reads the Version attribute, resets several collections to
' defaults, then sends each child element to the matching reader by its local name. After reading,
' it fills in defaults for anything still empty and recomputes plate positions on helical
' supports. Get_LineLoadStageTreeText separately builds a one-line text describing how one line
' load changes at one stage.
Imports System.Xml
Imports HelixPile.ETABSv1
Imports HelixPile.SoilProperty
Imports HelixPile.MathNet.Numerics
Imports HelixPile.LoadCombination
Imports DeepEx.ProjectDeep
Imports Dwg2SoilStrata
Imports HelixPile.HelicalProfileSpace
Imports HelixPile.section
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports ZedGraph

Partial Module MOD_DesignSection

    ''' <summary>
    ''' i selects the design section, i6 the line load and i1 the stage. Stage 0 gives text only if
    ''' the load is active there; later stages give text only when the active flag differs from the
    ''' previous stage. For example, IsActive = {False, True, True, False} gives "" at stage 0,
    ''' "ADD..." at stage 1, "" at stage 2 and "REMOVE..." at stage 3. Values are rounded to three
    ''' decimals, and "" is returned when nothing changes.
    ''' </summary>
    Function Get_LineLoadStageTreeText(ByRef i As Integer, ByRef i1 As Integer, ByRef i6 As Integer, ByRef DS() As DesignSection) As String
        Dim rslt As String = ""
        Dim entry As String = ""

        If i1 = 0 Then
            ' The stage 0 text labels the values Pz/Px, while later stages label the same fields
            ' qZ/qX.
            If DS(i).LineLoads(i6).IsActive(i1) Then entry = ("ADD Line Load: " & i6) & ", Pz= " & CStr(Math.Round(DS(i).LineLoads(i6).Pz(i1), 3)) & " Px= " & CStr(Math.Round(DS(i).LineLoads(i6).Px(i1), 3))
        Else
            entry = ""
            ' Reading the flag at i1 - 1 is valid only here, where i1 is not 0.
            If DS(i).LineLoads(i6).IsActive(i1) <> DS(i).LineLoads(i6).IsActive(i1 - 1) Then
                If DS(i).LineLoads(i6).IsActive(i1) Then
                    entry = ("ADD Line Load: " & i6) & ", qZ= " & CStr(Math.Round(DS(i).LineLoads(i6).Pz(i1), 3)) & " qX= " & CStr(Math.Round(DS(i).LineLoads(i6).Px(i1), 3))
                Else
                    entry = ("REMOVE Line Load: " & i6)
                End If
            End If
        End If

        If entry <> "" Then rslt = entry
        Return rslt
    End Function


    ''' <summary>
    ''' The root element gets the application version, which GetFromXML later converts to a number
    ''' for its old-version load combination check.
    ''' </summary>
    Sub WriteProjectToXML(ByRef x As XmlWriter)
        x.WriteStartElement("HelixProject")
        x.WriteAttributeString("Version", My.Application.Info.Version.ToString)

        'Write Input Project Data
        Call MODprojectInfo.ProjectInfoToXML(x, Project3D.GeneralInfo, "General", "GeneralInfo")
        Call Boring.WriteBoringsToXML(x, Project3D.Borings, "ALL")
        Call WriteHelicalsectionsToXML(x, HelicalAnchors, "HelicalSections")
        Call WritenNonHelicalsectionsToXML(x, NonHelicalSections, "NonHelicalSections")


        Call WriteSoilsToXML(x, Project3D.Soils, "SoilProperties")
        Call WriteTimeHistoriesToXML(x, "TimeHistories")
        Call writeDeckSectionsToXml(x, DeckSections.sections, "DeckSections")
        Call MaterialsToXML(x, Project3D.Concrete, "ConcreteMaterials")
        Call MaterialsToXML(x, Project3D.RebarSteel, "RebarMaterials")
        Call MaterialsToXML(x, Project3D.Steel, "SteelMaterials")
        Call MaterialsToXML(x, Project3D.Timber, "TimberMaterials")
        Call GFRP_Material.WriteMaterialsToXML(x, Project3D.GFRP_Materials)
        Call WriteAllDesignSectionsToXML(x, DesignSections, "DesignSections")
        ' The SPT, CPT, DCP and load test writers are all called through DesignSections(0), so
        ' saving needs at least one design section. They are written after the DesignSections
        ' element, which is the order the reader relies on.
        Call DesignSections(0).WriteAllSPTrecordsToXML(x)
        Call DesignSections(0).WriteAllCPTrecordsToXML(x)
        Call DesignSections(0).WriteAllDCPrecordsToXML(x)
        Call SPT_Analysis_Settings.WriteToXML(x, "All")
        '58 SPT Criteria
        Dim PSA As New PileSettlementAcceptance
        Call PSA.WritePileSettlementAcceptanceToXML(x, PileSettlementCriteria, "PileSettlementCriteria")
        ' The report template is optional and is left out when none exists. On load,
        ' defaultTemplate is then left as it was.
        If FRM_Reports.defaultTemplate IsNot Nothing Then Call FRM_Reports.defaultTemplate.writeXML(x)
        Call DesignSections(0).WriteAllLoadTestrecordsToXML(x, Project3D)
        Call DesignSections(0).WriteAllLateralLoadTestrecordsToXML(x, Project3D)

        'New: installation Pile Profile Factors 1/1/2023  
        Dim TFP As New TorqueFactorProfile
        Call TFP.WriteInstallationFactorsToXML(x, TorqueInstallationProfiles, "TorqueInstallationFactors")

        'New: installation Pile plate disturbance 1/04/2023 
        Dim PDF As PlateDisturbanceFactors
        PDF = PlateInstallationDisturb
        Call PDF.WriteToXML(x, "PlateInstallationDisturbance")
        'New: Pile analysis profile 14/07/2023
        Call PileAnalysisProfile.WriteProfilesToXML(x, "All", PileAnalysisProfiles)

        'New: Seismic on 24/02/2024
        Dim PDD As Project3D_Deep
        ' Project3D is passed through a Project3D_Deep variable to write the "Project3D" element,
        ' which GetFromXML reads back through Project3D.ReadToXML.
        PDD = Project3D
        Call PDD.WriteToXML(x, "P3", "Project3D")

        ' This closes HelixProject, so every writer above must close its own elements first.
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' WorkingDir is passed to ReturnXmlNodeList to select the /HelixProject nodes and their
    ''' Version attribute. IsCalculated is cleared because any earlier results do not belong to the
    ''' newly loaded data.
    ''' </summary>
    Sub GetFromXML(ByRef WorkingDir As String)
        IsCalculated = False

        Dim Version As Double
        Dim ProjectVersion As String = ""
        Dim XMLnode As XmlNodeList = ReturnXmlNodeList(WorkingDir, "/HelixProject", "Version", ProjectVersion)
        ' Version stays 0 when the attribute is absent or empty, and that 0 is what reaches
        ' CheckASloadCombOldVersion.
        If ProjectVersion <> "" Then Version = GetApplicationVersionToDouble(ProjectVersion)

        ' These collections and settings are reset before reading so that values from a previously
        ' open project do not survive. Parts missing from the file keep these fresh defaults.
        Project3D.SPT_Records.Clear()
        Project3D.LoadTestRecords = Nothing
        Project3D.GFRP_Materials.Clear()

        SPT_Analysis_Settings = New SPT_Bearing_Analysis(GeneralInfo)
        PlateInstallationDisturb = New PlateDisturbanceFactors

        Dim PSA As New PileSettlementAcceptance
        ' These defaults use the unit system already held in Project3D.GeneralInfo, because the
        ' file's GeneralInfo is only read later, inside the loop.
        Call PSA.SetDefaultCriteria(PileSettlementCriteria, Project3D.GeneralInfo.UnitSystem)

        'set default torque Factors Profile 2/1/2023
        Dim TFP As New TorqueFactorProfile
        Call TFP.SetDefault(TorqueInstallationProfiles, Project3D.GeneralInfo)


        ' Children are handled in document order, and element names not listed below are skipped.
        For Each XMLnode1 As XmlNode In XMLnode
            For i As Integer = 0 To XMLnode1.ChildNodes.Count - 1
                Select Case XMLnode1.ChildNodes(i).LocalName
                    Case "GeneralInfo"
                        ' The general info reader is given the first child of the GeneralInfo
                        ' element, not the element itself.
                        Call ProjectInfoFromXML(XMLnode1.ChildNodes(i).ChildNodes(0), Project3D.GeneralInfo)
                    ' Both element names are accepted for borings.
                    Case "BoringData", "Borings"
                        Call Boring.ReadBoringsFromXML(XMLnode1.ChildNodes(i), Project3D.Borings)

                    Case "HelicalSections"
                        Call ReadHelicalSectionsFromXML(XMLnode1.ChildNodes(i), Project3D.HelicalAnchors)

                    Case "NonHelicalSections"
                        Call ReadNonHelicalSectionsFromXML(XMLnode1.ChildNodes(i), Project3D.NonHelicalSections)

                    Case "SoilProperties"
                        Call ReadSoilsFromXML(XMLnode1.ChildNodes(i), Project3D.Soils)

                    Case "TimeHistories"
                        Call ReadTimeHistoriesFromXML(XMLnode1.ChildNodes(i))

                    Case "DeckSections"
                        Call ReadDeckSectionsFromXML(XMLnode1.ChildNodes(i), DeckSections.sections)
                    Case "ConcreteMaterials"
                        Call MaterialsFromXML(XMLnode1.ChildNodes(i), Project3D.Concrete)

                    Case "RebarMaterials"
                        Call MaterialsFromXML(XMLnode1.ChildNodes(i), Project3D.RebarSteel)
                        If Not Project3D.RebarSteel Is Nothing Then
                            For ii As Integer = 0 To Project3D.RebarSteel.GetUpperBound(0)
                                ' A zero eru is treated as not set and replaced by 675 / 10000 =
                                ' 0.0675, so rebar read with no value gets a nonzero one.
                                If Project3D.RebarSteel(ii).eru = 0.0# Then Project3D.RebarSteel(ii).eru = 675 / 10000
                            Next
                        End If

                    Case "SteelMaterials"
                        Call MaterialsFromXML(XMLnode1.ChildNodes(i), Project3D.Steel)
                        If Not Project3D.Steel Is Nothing Then
                            For ii As Integer = 0 To Project3D.Steel.GetUpperBound(0)
                                ' The same zero-eru default is applied to steel materials.
                                If Project3D.Steel(ii).eru = 0.0# Then Project3D.Steel(ii).eru = 675 / 10000
                            Next
                        End If

                    Case "TimberMaterials"
                        Call MaterialsFromXML(XMLnode1.ChildNodes(i), Project3D.Timber)

                    Case "GFRP_Materials"
                        Call GFRP_Material.ReadMaterialsFromXML(XMLnode1.ChildNodes, Project3D.GFRP_Materials)

                    Case "DesignSections"
                        Call ReadAllDesignSectionsFromXML(XMLnode1.ChildNodes(i), Project3D.DesignSections)

                    ' ReportOptions is recognised but does nothing.
                    Case "ReportOptions"

                    Case "SPTrecords"
                        ' These readers work through DesignSections(0), so the DesignSections
                        ' element must already have been read, which the writer's order ensures.
                        Call DesignSections(0).ReadAllSPTrecords(XMLnode1.ChildNodes(i))
                    Case "CPTrecords"
                        Call DesignSections(0).ReadAllCPTrecords(XMLnode1.ChildNodes(i))
                    Case "DCP_Records"
                        Call DesignSections(0).ReadAllDCPrecords(XMLnode1.ChildNodes(i))
                    Case "SPT_Bearing_Analysis"
                        Call SPT_Analysis_Settings.ReadFromXML(XMLnode1.ChildNodes(i))

                        '58 SPT Criteria
                    Case "PileSettlementCriteria"
                        Dim PSA1 As New PileSettlementAcceptance
                        ' This reader fills the shared PileSettlementCriteria, replacing the
                        ' defaults set before the loop.
                        Call PSA1.ReadPileSettlementAcceptanceFromXML(XMLnode1.ChildNodes(i), PileSettlementCriteria)

                    Case "ReportTemplate"
                        FRM_Reports.defaultTemplate = New ReportTemplate
                        Call FRM_Reports.defaultTemplate.readXML(XMLnode1.ChildNodes(i))
                        ' The flag marks that a template came from the file rather than being
                        ' created elsewhere.
                        FRM_Reports.defaultTemplateInitialized = True

                    Case "LoadTestRecords"
                        Call DesignSections(0).ReadAllLoadTestRecords(XMLnode1.ChildNodes(i), Project3D)
                    Case "LateralLoadTestRecords"
                        Call DesignSections(0).ReadAllLateralLoadTestRecords(XMLnode1.ChildNodes(i), Project3D)

                        '1/1/2023 New: InstallationPileTorqueFactors
                    Case "TorqueInstallationFactors"
                        ' The TFP used for the defaults is reused here, and the profiles read from
                        ' the file overwrite those defaults.
                        Call TFP.ReadInstallationFactorsFromXML(XMLnode1.ChildNodes(i), TorqueInstallationProfiles)
                    Case "DisturbanceFactors"
                        PlateInstallationDisturb = New PlateDisturbanceFactors
                        Call PlateInstallationDisturb.ReadFromXML(XMLnode1.ChildNodes(i))
                    Case "PileAnalysisProfiles"
                        Call PileAnalysisProfile.ReadProfilesFromXML(XMLnode1.ChildNodes(i), PileAnalysisProfiles)
                    Case "Project3D"
                        Call Project3D.ReadToXML(XMLnode1.ChildNodes(i).ChildNodes)

                End Select
            Next
        Next

        ' Rebars and default materials are set up only after the loop, so they see the unit system
        ' and materials read from the file.
        Call SetUpAllDefaultRebars(Project3D.Rebars, Project3D.GeneralInfo, Project3D)
        Call ResetDefaultMaterialsIfRequired(GeneralInfo.UnitSystem, Project3D)

        ' Standard GFRP materials are supplied both when the list is Nothing and when it is empty.
        If Project3D.GFRP_Materials Is Nothing Then
            Call GFRP_Material.SetStandardMaterials(Project3D.GFRP_Materials, Project3D.GeneralInfo.UnitSystem)
        ElseIf Project3D.GFRP_Materials.Count = 0 Then
            Call GFRP_Material.SetStandardMaterials(Project3D.GFRP_Materials, Project3D.GeneralInfo.UnitSystem)
        End If

        ' This guarantees at least one non-helical section after loading.
        If NonHelicalSections.Count = 0 Then NonHelicalSections.Add(New ConcreteCirSec("Concrete Circular 01"))

        If PileAnalysisProfiles.Count = 0 Then
            Dim PAP As New PileAnalysisProfile(GeneralInfo)
            Call PAP.SetDefaultProfiles(PileAnalysisProfiles, Project3D.GeneralInfo)
        End If


        ' Plate positions are recomputed once for each helical support, so a section with several
        ' helical supports is updated more than once.
        For Each DS In DesignSections
            For Each Ps In DS.PileSupports
                If Ps.IsHelical Then DS.UpdateAllPlatePositions(True)
            Next
        Next

        ' This runs last, on the fully loaded data, and receives the numeric file version (0 if
        ' none was found).
        Call CheckASloadCombOldVersion(Version)


    End Sub


End Module

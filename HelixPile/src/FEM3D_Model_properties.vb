''' <summary>
''' Holds the settings of a 3D finite element model: the mesh density level and the refinement
''' factors derived from it, the model's bounding box, soil options and view hide flags. The
''' constructor sets the factors for the default level and a default box. AdjustAutomaticMeshFactors
''' has to run again whenever the level changes, and ReadXML does this after loading. WriteToXML and
''' ReadXML store a subset of the fields as child elements named after them. The hide flags and
''' derived factors are not saved, so they fall back to their defaults on load. ReadXML also fills
''' in a minimum cohesion when the file has no UseMinimumCohesion element.
''' </summary>
Public Class FEM3D_Model_properties

    Public UseFEM3D As Boolean = False


    ''' <summary>
    ''' Level read by AdjustAutomaticMeshFactors, which handles 0 to 4; any other value leaves the
    ''' refinement factors as they were.
    ''' </summary>
    Public FE_MeshDiscritization3D As Integer = 1

    Public FE_UserdefinedMesh3D As Boolean = False


    Public FE_soilmesh3D As Double = 5.0#

    ''' <summary>
    ''' These three are derived from FE_MeshDiscritization3D, never read from XML, and are
    ''' overwritten by each AdjustAutomaticMeshFactors call.
    ''' </summary>
    Public Soilrefinement As Double
    Public cref_Beam As Double
    Public cref_Slab As Double
    ''' <summary>
    ''' The box has a Zmin but no Zmax, so only the model bottom is bounded vertically.
    ''' </summary>
    Public Xmin As Double
    Public Ymin As Double
    Public Zmin As Double
    Public Xmax As Double
    Public Ymax As Double

    Public FEMenableK0Conditions As Boolean = True

    Public FE_HardeningSoil_Solution As Integer = 1

    Public extrudeView As Boolean = True
    Public Show2DSoilCutSections As Boolean = True
    '3DHideOptions
    Public HideSoil As Boolean = False
    Public HideLayers As Boolean = False
    Public HideExcavationWalls As Boolean = False
    Public HideExcavationWalers As Boolean = False
    Public HideExcavationStruts As Boolean = False
    Public HideExcavationSlabs As Boolean = False
    Public HideExcavationAnchors As Boolean = False
    Public HideBuildings As Boolean = False
    Public HideWaterTable As Boolean = True
    Public HidePlaneLoadsSoil As Boolean = False
    Public HideFoundations As Boolean = False
    Public HideTrainTracks As Boolean = False
    Public HideBolts As Boolean = False
    Public HideTunnelLinings As Boolean = False

    Public UseMinimumCohesion As Boolean = True
    Public MinCohesion As Double = 0.0#
    Public ViewMaxScalesAllStages As Boolean = False
    Public ModelWallSegmentsAsSingleItems As Boolean = False

    ''' <summary>
    ''' Field initializers run before this body, so the factors come from level 1: soil 10, beam and
    ''' slab 2.
    ''' </summary>
    Sub New()
        Call AdjustAutomaticMeshFactors()
        Xmin = -60.0#
        Xmax = 60.0#
        Ymin = -60.0#
        Ymax = 60.0#
        Zmin = -50.0#
    End Sub

    Public Sub AdjustBoundaries(ByRef newXmin As Double, ByRef newXmax As Double, ByRef newYmin As Double, ByRef newYmax As Double, ByRef newZmin As Double)
        Me.Xmin = newXmin
        Me.Xmax = newXmax
        Me.Ymin = newYmin
        Me.Ymax = newYmax
        Me.Zmin = newZmin
    End Sub

    ''' <summary>
    ''' Each bound starts at plus or minus 10,000,000 so the first node replaces it; with no nodes,
    ''' X and Y keep these values.
    ''' </summary>
    Friend Sub AdjustBoundariesFromWorldPerimeter(ByRef project As MOD_3D_Project.Project3D_Deep)
        Xmin = 10000000.0#
        Ymin = 10000000.0#
        Zmin = 10000000.0#
        Xmax = -10000000.0#
        Ymax = -10000000.0#
        For i As Integer = 0 To project.NODES_VAR.Count - 1
            Xmin = Math.Min(Xmin, project.NODES_VAR(i).X)
            Ymin = Math.Min(Ymin, project.NODES_VAR(i).Y)
            Xmax = Math.Max(Xmax, project.NODES_VAR(i).X)
            Ymax = Math.Max(Ymax, project.NODES_VAR(i).Y)
        Next
        ' Zmin comes only from the project bottom and not from node coordinates, because Zmin is
        ' still at its start value here.
        Zmin = Math.Min(Zmin, project.ReturnProjectBottom(True))
    End Sub


    Public Sub AdjustAutomaticMeshFactors()
        ' Higher levels raise the soil refinement and lower the beam and slab factors; for
        ' example, level 3 gives 18 and 0.8.
        Select Case FE_MeshDiscritization3D
            Case 0
                Soilrefinement = 6.0#
                cref_Beam = 4.0#
                cref_Slab = 4.0#

            Case 1
                Soilrefinement = 10.0#
                cref_Beam = 2.0#
                cref_Slab = 2.0#

            Case 2
                Soilrefinement = 14.0#
                cref_Beam = 1.0#
                cref_Slab = 1.0#

            Case 3
                Soilrefinement = 18.0#
                cref_Beam = 0.8
                cref_Slab = 0.8

            Case 4
                Soilrefinement = 26.0#
                cref_Beam = 0.6
                cref_Slab = 0.6

        End Select


    End Sub

    ''' <summary>
    ''' Returns 9 for unit system 1 and 3 for any other; with no declared type, the result is an
    ''' Object.
    ''' </summary>
    Public Function getLmnq()
        Dim leng
        If Project3D.GeneralInfo.UnitSystem = 1 Then
            leng = 9
        Else
            leng = 3
        End If

        Return leng
    End Function

    ''' <summary>
    ''' Numbers and Booleans are turned into element text by implicit conversion, and each value is
    ''' written as a child element named after its field.
    ''' </summary>
    Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)
        wn.WriteElementString("FE_MeshDiscritization3D", FE_MeshDiscritization3D)
        wn.WriteElementString("FE_UserdefinedMesh3D", FE_UserdefinedMesh3D)
        wn.WriteElementString("FE_soilmesh3D", FE_soilmesh3D)
        wn.WriteElementString("UseFEM3D", UseFEM3D)
        wn.WriteElementString("extrudeView", extrudeView)
        wn.WriteElementString("Show2DSoilCutSections", Show2DSoilCutSections)
        wn.WriteElementString("Xmin", Xmin)
        wn.WriteElementString("Ymin", Ymin)
        wn.WriteElementString("Zmin", Zmin)
        wn.WriteElementString("Xmax", Xmax)
        wn.WriteElementString("Ymax", Ymax)
        wn.WriteElementString("FEMenableK0Conditions", FEMenableK0Conditions)
        wn.WriteElementString("FE_HardeningSoil_Solution", FE_HardeningSoil_Solution)
        wn.WriteElementString("UseMinimumCohesion", UseMinimumCohesion)
        wn.WriteElementString("MinCohesion", MinCohesion)
        wn.WriteElementString("ViewMaxScalesAllStages", ViewMaxScalesAllStages)
        wn.WriteElementString("ModelWallSegmentsAsSingleItems", ModelWallSegmentsAsSingleItems)
        wn.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Each child element is matched to a field by local name, and unknown names are ignored;
    ''' InnerText is converted implicitly, so text that does not fit the field's type raises a
    ''' conversion error.
    ''' </summary>
    Public Sub ReadXML(ByRef wn1 As Xml.XmlNodeList)
        Dim MinCohFromold = False
        For Each node As Xml.XmlNode In wn1
            Select Case node.LocalName
                Case "FE_MeshDiscritization3D"
                    FE_MeshDiscritization3D = node.InnerText
                Case "FE_UserdefinedMesh3D"
                    FE_UserdefinedMesh3D = node.InnerText
                Case "FE_soilmesh3D"
                    FE_soilmesh3D = node.InnerText
                Case "UseFEM3D"
                    UseFEM3D = node.InnerText
                Case "extrudeView"
                    extrudeView = node.InnerText
                Case "Show2DSoilCutSections"
                    Show2DSoilCutSections = node.InnerText
                Case "Xmin"
                    Xmin = node.InnerText
                Case "Ymin"
                    Ymin = node.InnerText
                Case "Zmin"
                    Zmin = node.InnerText
                Case "Xmax"
                    Xmax = node.InnerText
                Case "Ymax"
                    Ymax = node.InnerText
                Case "FEMenableK0Conditions"
                    FEMenableK0Conditions = node.InnerText
                Case "FE_HardeningSoil_Solution"
                    FE_HardeningSoil_Solution = node.InnerText
                Case "UseMinimumCohesion"
                    UseMinimumCohesion = node.InnerText
                    ' Records that the file carries the cohesion setting, so the defaults below
                    ' are skipped.
                    MinCohFromold = True
                Case "MinCohesion"
                    MinCohesion = node.InnerText
                Case "ViewMaxScalesAllStages"
                    ViewMaxScalesAllStages = node.InnerText
                Case "ModelWallSegmentsAsSingleItems"
                    ModelWallSegmentsAsSingleItems = node.InnerText

            End Select
        Next
        ' Must follow the loop so the factors match the level just loaded.
        Call Me.AdjustAutomaticMeshFactors()
        ' When the file lacks UseMinimumCohesion, the option is forced on and MinCohesion is
        ' replaced even if a MinCohesion element was read. Unit system 1 gets 30; system 2 gets
        ' 0.5; systems above 2 get 0.5 scaled by DetermineUnitConvertorStress(2, system).
        If MinCohFromold = False Then
            UseMinimumCohesion = True
            If Project3D.GeneralInfo.UnitSystem = 1 Then
                MinCohesion = 30.0#
            Else
                MinCohesion = 0.5
                If Project3D.GeneralInfo.UnitSystem > 2 Then
                    MinCohesion *= DetermineUnitConvertorStress(2, Project3D.GeneralInfo.UnitSystem)
                End If
            End If
        End If

    End Sub

End Class

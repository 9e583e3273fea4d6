' Converts a legacy 3D project's design sections into an exporter project model, and supplies tag
' builders, angle and unit helpers, and XML wrappers for topo point collections.
' extractHoloLinkDataDeprecated first lets DeepExToHololensConverter build the base project. It
' then goes through each design section stage by stage, turning the wall surface polylines into
' one surface section per stage and adding it to the matching stage of deepEx.CurrentModel.
' DeepExLinkUtils holds shared helpers; its unit conversions read the global Project3D.GeneralInfo
' when called, so that object must be populated first.
Imports MitaRen
Imports ValriLix

Module cl_HololensExporterDeep

    ''' <summary>
    ''' Returns the project built by ExtractProject, enriched in place. Each design section adds its
    ''' per-stage surface sections to CurrentModel and appends one SiteModelDx to SiteModelList.
    ''' </summary>
    Friend Function extractHoloLinkDataDeprecated(ByRef P3 As Project3D_Deep) As DeepExProject
        Dim MyExporter As New DeepExToHololensConverter
        Dim deepEx = MyExporter.ExtractProject(P3)
        'Εξαγωγή τοίχων
        'Create Surface Section for every stoixos within Walls

        For i = 0 To P3.DesignSections.Length - 1

            Dim S1 = P3.DesignSections(i)

            Dim site As New SiteModelDx
            site.Name = S1.Name
            DeepExLinkUtils.ExtractLegacyWallData(S1.Staging(0).MyWall).Positioning = 0
            If S1.UseRightWall Then DeepExLinkUtils.ExtractLegacyWallData(S1.Staging(1).MyWall).Positioning = 2

            ' The bound is inclusive, so StagesList and Staging(0).S (and Staging(1).S when a
            ' right wall is used) must each hold GetNumberOfStages + 1 entries, or the indexing
            ' below throws.
            For istep = 0 To S1.GetNumberOfStages
                Dim stg = deepEx.CurrentModel.StagesList(istep)
                'surf_section_dx
                'So we have to retrieve Consecutive Surface Lines
                Dim pntList As MODgraphs.Dpoint()
                Dim mysection = S1
                ' The same text serves as both tag and name, zero-padded to four digits: stage 7
                ' gives "SURF_SECTION_0007".
                Dim myTag = "SURF_SECTION_" & istep.ToString("D4")
                Dim surf_xling As New SurfaceSectionDx() With {.Tag = myTag, .Name = myTag}
                '... 1 Internally
                pntList = mysection.Staging(0).S(istep).SurfaceL

                ' The left wall's inner surface line always opens the section, so it alone carries
                ' CapStart.
                Dim itmL As New SurfaceSectionDx.SurfaceSectionItemDx() With {
     .CapStart = True,
     .CapEnd = False,
     .Positioning = 0,
     .SurfaceCategory = 0}


                For Each v In pntList
                    itmL.SurfaceLine.AddVertex(New Vertex(v.X, v.Y))
                Next
                surf_xling.SectionItems.Add(itmL)

                'Οχι αποκάθισα.Θα ξαναγυρίσω.Υπάρχει περίπτωση τσακωμού με τις επιφάνειες
                Dim MyPos As Integer = 2
                Dim MyFlag As Boolean = True
                If S1.UseRightWall Then
                    MyPos = 1
                    MyFlag = False
                End If
                '... 2 Externally
                pntList = mysection.Staging(0).S(istep).SurfaceR

                Dim itmLExt As New SurfaceSectionDx.SurfaceSectionItemDx() With {
               .CapStart = False,
               .CapEnd = MyFlag,
               .Positioning = MyPos,
               .SurfaceCategory = 0}


                For Each v In pntList
                    itmLExt.SurfaceLine.AddVertex(New Vertex(v.X, v.Y))
                Next
                surf_xling.SectionItems.Add(itmLExt)
                '+ 3 Add Right Wall If Exists
                'CAP FLAGS 
                'Έχει προκύψει ένα πρόβλημα.
                'Επιφάνειες τέμνονται , αλληλοκαλύπτονται
                'The CapIncoming -Ending .. Cause overriding
                'Order according Imperially Ending with only One with the
                'different attitude being the Incoming 
                If S1.UseRightWall Then
                    Dim pntListR As MODgraphs.Dpoint()
                    '...Externally
                    pntListR = mysection.Staging(1).S(istep).SurfaceR

                    ' The right wall's outer line is the final item here, so it takes position 2
                    ' and the end cap.
                    Dim itmLExtR As New SurfaceSectionDx.SurfaceSectionItemDx() With {
               .CapStart = False,
               .CapEnd = True,
               .Positioning = 2,
               .SurfaceCategory = 0}


                    For Each v In pntListR
                        itmLExtR.SurfaceLine.AddVertex(New Vertex(v.X, v.Y))
                    Next
                    surf_xling.SectionItems.Add(itmLExtR)
                End If
                ' Exactly one surface section is added per stage index, with two items, or three
                ' when a right wall is used.
                stg.AddSurfaceSection(surf_xling)
            Next

            '' ΕΧΕΙ ΝΟΗΜΗ ΝΑ ΕΞΑΓΕΙ ΣΤΟ ΜΕΤΑΓΕΝΕΣΤΕΡΟ ΣΤΑΔΙΟ ΣΥΧΝΟΥΣ ΕΓΚΑΡΣΙΩΣ ΥΠΟΣΤΥΛΩΜΑΤΩΝ
            If S1.Supports IsNot Nothing Then
                For Each myst In S1.Supports
                    Dim actst(myst.IsActive.Length) As Boolean
                    For ist = 0 To myst.IsActive.Length - 1
                        actst(ist) = myst.IsActive(ist)

                    Next
                Next
            End If

            For Each myStg In S1.Staging(0).S
                Dim stage As New StageDx
                stage.Name = myStg.Name
            Next

            ' The site carries only the section name; no geometry is attached to it in this
            ' method.
            deepEx.SiteModelList.Add(site) 'Έλεγχος για τον ρόλο της 

        Next

        Return deepEx

    End Function

    ''' <summary>
    ''' Stateless tag, angle and unit helpers. The origin constants select the tag prefix, and each
    ''' family (beam, hydraulic, concrete) numbers its own origins.
    ''' </summary>
    Public Class DeepExLinkUtils
        Public Const BEAM_ORIGIN_GLOBAL As Integer = 0
        Public Const BEAM_ORIGIN_STRUT As Integer = 1
        Public Const BEAM_ORIGIN_WALE As Integer = 2
        Public Const BEAM_ORIGIN_WALL As Integer = 3
        Public Const HYD_ORIGIN_WALE As Integer = 0
        Public Const HYD_ORIGIN_STRUT As Integer = 1
        Public Const CONCRETE_ORIGIN_GLOBAL As Integer = 0
        Public Const CONCRETE_ORIGIN_SUPPORT As Integer = 1
        Public Const CONCRETE_ORIGIN_WALES As Integer = 2
        Public Const CONCRETE_ORIGIN_WALLS As Integer = 3


        ''' <summary>
        ''' Level 0 gives the plain form, for example index 5 as "WALL_005". Other levels append an
        ''' unpadded suffix: index 5, level 2 gives "WALL_005_L2".
        ''' </summary>
        Public Shared Function GetWallTagByIndex(ByVal index As Integer, ByVal level As Integer)
            If level = 0 Then
                Return String.Format("WALL_{0:000}", index)
            Else
                Return String.Format("WALL_{0:000}_L{1:##0}", index, level)
            End If
        End Function

        Public Shared Function GetWallPerimeterTagByIndex(ByVal index As Integer)
            Return "WP_" & index.ToString("D3")
        End Function

        ''' <summary>
        ''' The segment tag nests under its perimeter tag: "WP_003" with index 12 gives
        ''' "WP_003_SEG_012".
        ''' </summary>
        Public Shared Function GetWallSegmentTagByIndex(ByVal perimeterTag As String, ByVal index As Integer)
            Return perimeterTag & "_SEG_" & index.ToString("D3")
        End Function

        Public Shared Function GetStageTagByIndex(ByVal index As Integer)

            Return "STAGE_" & index.ToString("D3")
        End Function

        Public Shared Function GetSurfaceTagByIndex(ByVal index As Integer)
            Return "SURFACE_" & index.ToString("D3")
        End Function

        ''' <summary>
        ''' Five-digit padding; variable nodes differ only by the "NV_" prefix, so index 42 gives
        ''' "NV_00042" or "N_00042".
        ''' </summary>
        Public Shared Function GetNodeTag(ByVal index As Integer, ByVal isVariableNode As Boolean) As String
            If isVariableNode Then Return "NV_" & index.ToString("D5") Else Return "N_" & index.ToString("D5")
        End Function

        Public Shared Function GetFootingTag(ByVal index As Integer)
            Return "FOOT_" & index.ToString("D5")
        End Function

        Public Shared Function GetBearingPlateTag(ByVal index As Integer)
            Return "BPLATE_" & index.ToString("D6")
        End Function

        ''' <summary>
        ''' An origin outside the four constants falls back to "BMOTHR_". "D3" is a minimum width,
        ''' so index 4 with origin 2 gives "BMWALE_004", and 1234 stays "1234".
        ''' </summary>
        Public Shared Function GetBeamSectionTag(ByVal index As Integer, ByVal origin As Integer) As String
            Dim tag = "BMOTHR_"
            Select Case origin
                Case BEAM_ORIGIN_GLOBAL : tag = "BM_"
                Case BEAM_ORIGIN_STRUT : tag = "BMSTR_"
                Case BEAM_ORIGIN_WALE : tag = "BMWALE_"
                Case BEAM_ORIGIN_WALL : tag = "BMWALL_"
            End Select
            Return tag & index.ToString("D3")
        End Function

        ''' <summary>
        ''' The hydraulic origins use their own numbering (wale 0, strut 1), unlike the beam
        ''' constants, and any other value gives "HYDOTHR_".
        ''' </summary>
        Public Shared Function GetHydraulicSectionTag(ByVal index As Integer, ByVal origin As Integer) As String
            Dim tag = "HYDOTHR_"
            Select Case origin
                Case HYD_ORIGIN_WALE : tag = "HYDWALE_"
                Case HYD_ORIGIN_STRUT : tag = "HYDSTR_"

            End Select
            Return tag & index.ToString("D3")
        End Function

        ''' <summary>
        ''' Same prefixes as the indexed overload, but the parent's tag replaces the number, for
        ''' example "BMSTR_" &amp; "WALE_002".
        ''' </summary>
        Public Shared Function GetBeamSectionTag(ByVal fatherTag As String, ByVal origin As Integer) As String
            Dim tag = "BMOTHR_"
            Select Case origin
                Case BEAM_ORIGIN_GLOBAL : tag = "BM_"
                Case BEAM_ORIGIN_STRUT : tag = "BMSTR_"
                Case BEAM_ORIGIN_WALE : tag = "BMWALE_"
                Case BEAM_ORIGIN_WALL : tag = "BMWALL_"
            End Select
            Return tag & fatherTag
        End Function

        ''' <summary>
        ''' Unknown origins fall back to "CSOTHER_"; origin 1 with index 9 gives "CSSUP_009".
        ''' </summary>
        Public Shared Function GetConcreteSectionTag(ByVal index As Integer, ByVal origin As Integer) As String
            Dim tag = "CSOTHER_"
            Select Case origin
                Case CONCRETE_ORIGIN_GLOBAL : tag = "CS_"
                Case CONCRETE_ORIGIN_SUPPORT : tag = "CSSUP_"
                Case CONCRETE_ORIGIN_WALES : tag = "CSWALE_"
                Case CONCRETE_ORIGIN_WALLS : tag = "CSWALL_"
            End Select
            Return tag & index.ToString("D3")
        End Function

        Public Shared Function GetWaleSectionTag(ByVal index As Integer) As String
            Return "WS_" & index.ToString("D3")
        End Function

        Public Shared Function GetSupportTag(ByVal index As Integer, ByVal type As Integer) As String
            Return "SUP_" & index.ToString("D3")
        End Function

        Public Shared Function GetWaleTag(ByVal index As Integer) As String
            Return "WALE_" & index.ToString("D3")
        End Function

        ''' <summary>
        ''' Mirrors the angle about 90 degrees and shifts it into [0, 360): 0 gives 90, 90 gives 0,
        ''' 180 gives 270. VB Mod keeps the dividend's sign, so inputs above 450 come back negative
        ''' (500 gives -50).
        ''' </summary>
        Public Shared Function NormalizeAngle(ByVal ang As Double) As Double
            Return (-(ang - 90.0) + 360.0) Mod 360.0
        End Function

        ''' <summary>
        ''' Effectively negates the angle and wraps it into [-180, 180]: 10 gives -10, 90 gives -90,
        ''' 270 gives 90, and 350 gives 10 (normalized 100, minus 90).
        ''' </summary>
        Public Shared Function GetUnityAngle(ByVal ang As Double) As Double
            Dim newang = NormalizeAngle(ang) - 90.0
            If newang > 180 Then Return -360 + newang Else Return newang
        End Function

        Public Shared Function Rad2Deg(ByVal angInRad As Double) As Double
            Return angInRad * (180.0 / Math.PI)
        End Function

        Public Shared Function Deg2Rad(ByVal angInDeg As Double) As Double
            Return angInDeg * (Math.PI / 180.0)
        End Function


        ''' <summary>
        ''' Builds one detailed concrete section per Diaphragm entry, in list order, using the
        ''' project's concrete, rebar steel and general info for every section.
        ''' </summary>
        Public Shared Function extractConcreteDetailSectionData(ByRef wl As Wall, ByRef p3 As Project3D_Deep) As List(Of ConcreteDetailedSection)

            Dim idctr As Integer = 0
            Dim myConcreteSectionList As New List(Of ConcreteDetailedSection)

            For Each mdsecA In wl.Diaphragm
                Dim myDSect As New ConcreteDetailedSection()
                myDSect.SetFromConcreteSection(mdsecA, 0.0, True, False, True, idctr, True, 1, p3.Concrete, p3.RebarSteel, p3.GeneralInfo)
                myConcreteSectionList.Add(myDSect)

            Next

            Return myConcreteSectionList

        End Function

        ''' <summary>
        ''' Places the segment at the wall's X and Top, and sizes it from S(), W() and L. The new
        ''' object is returned, and the WallInstance is not changed.
        ''' </summary>
        Friend Shared Function ExtractLegacyWallData(ByRef wl As WallInstance) As WallSegmentDx
            Dim deepExWall As WallSegmentDx = New WallSegmentDx()


            deepExWall.Transform = New TransformDx() With {.Position = New Vertex(wl.X, wl.Top)}
            deepExWall.Dimension = New Vertex(wl.S(), wl.W(), wl.L)
            Return deepExWall
        End Function

        ''' <summary>
        ''' All conversion helpers read the global Project3D.GeneralInfo at call time, so results
        ''' follow whatever project is currently loaded.
        ''' </summary>
        Friend Shared Function convDX() As Double
            Return Project3D.GeneralInfo.ConvDX
        End Function

        ''' <summary>
        ''' convDXtoBig and convDXtoSmall are inverses: with ConvDX 1000, 2.5 becomes 2500 and back
        ''' again.
        ''' </summary>
        Friend Shared Function convDXtoBig(ByVal m As Double) As Double
            Return m * Project3D.GeneralInfo.ConvDX
        End Function

        Friend Shared Function convDXtoSmall(ByVal m As Double) As Double
            Return m / Project3D.GeneralInfo.ConvDX
        End Function


        Friend Shared Function getUnitSystem() As Integer
            Return Project3D.GeneralInfo.UnitSystem
        End Function

    End Class


End Module

''' <summary>
''' Thin wrappers that forward topo point collections to the MitaRen XML utilities. ImportFromXml
''' reverses either export into a TopoPointCollection.
''' </summary>
Public Class DxLinkTopoPointWrapper

    Public Shared Function ExportToSingleLineXmlString(ByRef pointCollection As TopoPointCollection) As String
        Return MitaRen.Utilities.XML.ExportToSingleLineXmlString(pointCollection)
    End Function

    Public Shared Function ExportToXmlString(ByRef pointCollection As TopoPointCollection, ByVal omitDeclaration As Boolean) As String

        Return MitaRen.Utilities.XML.ExportToXMLstring(pointCollection, omitDeclaration)
    End Function

    Public Shared Function ImportFromXml(ByVal xmlString As String) As TopoPointCollection
        Return MitaRen.Utilities.XML.ImportFromXMLString(Of TopoPointCollection)(xmlString)

    End Function

End Class

' Builds a structured description of a design section as indented JSON, using nested dictionaries
' and lists that Newtonsoft.Json serializes once at the end. GenerateDescriptionJSON reads the
' section's own staging, walls, supports, soil nails and codes. It also reads wall sections,
' tiebacks, struts and slabs from the passed Project3D_Deep. It groups all of this under project
' info, excavation, supports, special elements and, when asked, analysis results. Ground profiles
' arrive as text from GenerateCoordinateDescriptions, and ParseCoordinateDescription turns them
' back into point lists, so that parser depends on the exact wording of that text. The excavation
' block has different keys and shapes for one, two or more walls, so consumers must handle each
' shape.
Imports Newtonsoft.Json
Partial Module MOD_DesignSection
    Partial Public Class DesignSection

        ''' <summary>
        ''' Returns the whole description as one indented JSON string. Analysis results and warnings
        ''' are added only when IncludeAnalysisSummary is True. Keys are added with Dictionary.Add,
        ''' which throws on a repeated key, so any new key must not collide with one already written
        ''' to the same dictionary.
        ''' </summary>
        Public Function GenerateDescriptionJSON(ByRef P3 As Project3D_Deep, Optional IncludeAnalysisSummary As Boolean = False) As String
            Dim JSON = New Dictionary(Of String, Object)
            ' NW is the highest wall index, not a count. Loops run 0 To NW and the wall count is
            ' written as NW + 1, so NW = 0 means a single wall and NW = 1 means two walls.
            Dim NW = GetNumberOfWalls()
            '
            Dim WT = New List(Of Integer)
            ' WT, TC and TG are per-wall lists indexed by wall position i: the wall type, the wall
            ' type class index, and that class's description. They are filled before the Select on
            ' NW so that every branch can read them by position.
            Dim TC = New List(Of Integer)
            Dim TG = New List(Of String)
            '
            For i = 0 To NW
                '
                WT.Add(P3.WallSections(Staging(i).MyWall.MyWallIndex).WallType)
                ' Each wall position reaches its P3.WallSections entry through the wall's
                ' MyWallIndex. A wall's position in Staging and its index in WallSections can
                ' therefore differ.
                TC.Add(P3.WallSections(Staging(i).MyWall.MyWallIndex).WallTypeClassIndex)
                ' TC(i) is read right after it is added, which keeps TC and TG aligned with i.
                TG.Add(MOD_WallTypeClass.WallTypeClasses(TC(i)).Describe)

            Next
            '
            Dim NS As Integer = GetNumberOfStages()
            '
            JSON.Add("projectInfo", New Dictionary(Of String, Object) From {
            {"initialGroundCoordinates", ParseCoordinateDescription(GenerateCoordinateDescriptions(0, "Initial "))},
            {"finalStageCoordinates", ParseCoordinateDescription(GenerateCoordinateDescriptions(0, "Final stage "))},
            {"hasTrainLoads", (Trains.Count > 0)}
            })

            ' Determine if this is an AASHTO highway project
            Dim IsAASHTOHighwayProject As Boolean = False

            ' The flag is set when any design section of the project, not only this one, has a
            ' name containing AASHTO in any letter case. The loop stops at the first match.
            For Each sec As DesignSection In P3.DesignSections
                If sec.Name.ToUpper.Contains("AASHTO") Then
                    IsAASHTOHighwayProject = True
                    Exit For
                End If
            Next

            ' JSON("projectInfo") is typed as Object, so these assignments reach the inner
            ' dictionary's indexer through late binding at run time. The indexer adds a key or
            ' overwrites it if present, and this form compiles only with Option Strict Off.
            JSON("projectInfo")("analysisType") = ReturnAnalysisDescription()
            JSON("projectInfo")("isAAShtoHighwayProject") = IsAASHTOHighwayProject
            JSON("projectInfo")("hasSeismic") = HasSeismic()
            ' The peak seismic acceleration is written only when seismic loading is present, so
            ' consumers must treat the key as optional.
            If HasSeismic() = True Then
                JSON("projectInfo")("maxSeismicAcceleration") = ReturnSeismic_AxMax()
            End If
            JSON.Add("hasTunnels", (TunnelInstances.Count > 0))

            '
            If Stages(0).SoilCode_Use Then
                ' Any exception from these lookups, such as an out-of-range code or case index, is
                ' swallowed and the keys are left out. If the name lookup succeeds and the case
                ' lookup fails, only the first key is written.
                Try
                    JSON.Add("usesStandardLoadCombination", SoilCodes(Stages(0).SoilCode_Index).Name)
                    JSON.Add("usesStandardLoadCombinationCase", SoilCodes(Stages(0).SoilCode_Index).S(Stages(0).SoilCode_Case).Name)
                Catch ex As Exception

                End Try

            End If
            If Stages(0).UseMultipleCodes Then
                Dim UC = Return_UserCodeIndex()
                If UC >= 0 Then
                    ' The user code index is checked against both ends of UserSoilCodes before
                    ' use, so a negative or too-large index writes nothing. Only the first case,
                    ' S(0), is reported.
                    If UserSoilCodes.Count - 1 >= UC Then
                        JSON.Add("usesUserDefinedLoadCombination", UserSoilCodes(UC).Name)
                        JSON.Add("userDefinedStandardLoadCombinationCase", UserSoilCodes(UC).S(0).Name)
                    End If
                End If
            End If
            '
            Select Case NW
                ' Single wall. Depth, wall length, top and X are reported only if the wall is
                ' active at some stage. Otherwise the excavation is described as a stability or
                ' tunnel problem, unless a shape description exists.
                Case 0
                    '
                    Dim EXCmax As Double = GetExcavationMax(0)
                    Dim WalLmax As Double = GetMaxWallL(0)
                    ' An empty shape description falls back to a fixed label in both branches
                    ' below, so the type key is always written.
                    Dim EXCdescribe As String = ReturnExcavationShapeDecribe(True)
                    Dim EXCJSON = New Dictionary(Of String, Object)

                    If WallIsActiveAtAnyStage(0) Then

                        EXCJSON.Add("type", If(EXCdescribe <> "", EXCdescribe, "Standard excavation"))
                        EXCJSON.Add("depth", Math.Round(EXCmax, 3))
                        EXCJSON.Add("wallDepth", Math.Round(WalLmax, 3))
                        EXCJSON.Add("topOfWallElevation", Staging(0).MyWall.Top)
                        EXCJSON.Add("wallXCoordinate", Math.Round(Staging(0).MyWall.X, 3))

                    Else

                        EXCJSON.Add("type", If(EXCdescribe <> "", EXCdescribe, "Stability or tunnel problem no wall is active"))

                    End If

                    '
                    EXCJSON.Add("finalMinimumWaterElevation", Math.Min(Staging(0).S(NS).Water.Z, Staging(0).S(NS).Water.Zexc))
                    '
                    Select Case ShapeType
                        Case 0

                            Select Case WT(0)
                                Case 1, 8
                                    ' Stage index NS is used as the last stage here and below. The
                                    ' marine label is added only for shape type 0 and wall types 1
                                    ' or 8, when the excavation-side water level Zexc is above the
                                    ' Y of the first right-side surface point. For example, Zexc =
                                    ' 2.0 over a surface at 1.5 adds it, while Zexc = 1.5 does
                                    ' not.
                                    If Staging(0).S(NS).Water.Zexc > Staging(0).S(NS).SurfaceR(0).Y Then
                                        EXCJSON.Add("environmentType", "Bulkhead project in marine environment")
                                    End If
                            End Select

                    End Select
                    '
                    Dim WJSON = New Dictionary(Of String, Object)
                    '
                    WJSON.Add("wallData", GetWallString(0, P3))
                    ' The recommended wall class is reported only when UseRT_Wall is False for the
                    ' wall. In this single-wall branch wallRecommendations is one object, while
                    ' the other branches write a list of per-wall objects.
                    If UseRT_Wall(0) = False Then
                        WJSON.Add("recommendedWall", TG(0))
                        WJSON.Add("recommendedWallTypeClassIndex", TC(0))
                    End If
                    EXCJSON.Add("wallRecommendations", WJSON)
                    ' supportMethods is always written for a single wall. In the two-wall branch,
                    ' only the plain two-sided layout writes it.
                    EXCJSON.Add("supportMethods", GetSupportsDetailedJSON(P3))
                    JSON.Add("excavation", EXCJSON)
                ' Two walls. Tiered, deadman and bin layouts are tested in that order and the
                ' first match wins. Otherwise the two walls are treated as the two sides of one
                ' excavation.
                Case 1
                    '
                    Dim EXCJSON = New Dictionary(Of String, Object)
                    If IsTieredExcavation() Then
                        EXCJSON.Add("type", "Tiered excavation")
                        EXCJSON.Add("numberOfWallTiers", NW + 1)
                        ' Total depth adds both walls' maximum excavations, e.g. 4.0 + 3.5 = 7.5,
                        ' rounded to three decimals.
                        Dim exctotal = GetExcavationMax(1) + GetExcavationMax(0)
                        EXCJSON.Add("totalExcavationDepth", Math.Round(exctotal, 3))
                        Dim upperwallinfo As New Dictionary(Of String, Object)
                        upperwallinfo.Add("length", Math.Round(GetMaxWallL(0), 3))
                        upperwallinfo.Add("xCoordinate", Math.Round(Staging(0).MyWall.X, 3))
                        EXCJSON.Add("upperWall", upperwallinfo)
                        Dim lowerwallinfo As New Dictionary(Of String, Object)
                        lowerwallinfo.Add("length", Math.Round(GetMaxWallL(1), 3))
                        lowerwallinfo.Add("xCoordinate", Math.Round(Staging(1).MyWall.X, 3))
                        EXCJSON.Add("lowerWall", lowerwallinfo)
                    ElseIf IsDeadManWall() Then
                        ' Wall 1 is reported as the front wall and wall 0 as the deadman, so the
                        ' excavation depth here comes from wall 1, not wall 0.
                        EXCJSON.Add("type", "Deadman wall project")
                        EXCJSON.Add("excavationDepth", Math.Round(GetExcavationMax(1), 3))
                        Dim mainwallinfo As New Dictionary(Of String, Object)
                        mainwallinfo.Add("length", Math.Round(GetMaxWallL(1), 3))
                        mainwallinfo.Add("xCoordinate", Math.Round(Staging(1).MyWall.X, 3))
                        EXCJSON.Add("frontWall", mainwallinfo)
                        Dim deadmaninfo As New Dictionary(Of String, Object)
                        deadmaninfo.Add("length", Math.Round(GetMaxWallL(0), 3))
                        deadmaninfo.Add("xCoordinate", Math.Round(Staging(0).MyWall.X, 3))
                        EXCJSON.Add("deadmanWall", deadmaninfo)
                    ElseIf IsBinType() Then
                        EXCJSON.Add("type", "Bin type wall project")
                        ' Only the right wall carries an excavation depth. The left wall reports
                        ' its maximum length as depth, plus its top elevation.
                        Dim leftwallinfo As New Dictionary(Of String, Object)
                        leftwallinfo.Add("depth", Math.Round(GetMaxWallL(0), 3))
                        leftwallinfo.Add("topElevation", Staging(0).MyWall.Top)
                        EXCJSON.Add("leftWall", leftwallinfo)
                        Dim rightwallinfo As New Dictionary(Of String, Object)
                        rightwallinfo.Add("excavationDepth", Math.Round(GetExcavationMax(1), 3))
                        rightwallinfo.Add("depth", Math.Round(GetMaxWallL(1), 3))
                        rightwallinfo.Add("topElevation", Staging(1).MyWall.Top)
                        EXCJSON.Add("rightWall", rightwallinfo)

                    Else
                        EXCJSON.Add("supportMethods", GetSupportsDetailedJSON(P3))
                        EXCJSON.Add("excavationDepth", Math.Round(GetExcavationMax(0), 3))
                        EXCJSON.Add("wallDepth", Math.Round(GetMaxWallL(0), 3))
                        EXCJSON.Add("topOfWallElevation", Staging(0).MyWall.Top)
                        EXCJSON.Add("leftWallXCoordinate", Math.Round(Staging(0).MyWall.X, 3))
                        EXCJSON.Add("rightWallXCoordinate", Math.Round(Staging(1).MyWall.X, 3))
                        ' Width is the right wall's X minus the X of the first right-side surface
                        ' point of wall 0 at the last stage, e.g. 20.0 - 5.0 = 15.0. It is not the
                        ' difference between the two wall X values.
                        EXCJSON.Add("excavationWidth", Math.Round(Staging(1).MyWall.X - Staging(0).S(NS).SurfaceR(0).X, 3))

                    End If
                    ' These keys follow the layout-specific ones in every two-wall layout, so
                    ' numberOfWalls is always 2 here.
                    EXCJSON.Add("numberOfWalls", NW + 1)
                    EXCJSON.Add("initialWaterElevation", Staging(0).S(0).Water.Z)
                    Dim WJWE = New List(Of Dictionary(Of String, Object))
                    For i = 0 To NW
                        WJWE.Add(New Dictionary(Of String, Object) From {
                            {"wallNumber", i + 1},
                            {"topOfWallElevation", Staging(i).MyWall.Top}
                        })
                    Next
                    EXCJSON.Add("wallElevations", WJWE)
                    ' The final water level is the lower of Z and Zexc at wall 1's last stage. For
                    ' example, Z = 3.0 and Zexc = 1.2 gives 1.2.
                    EXCJSON.Add("finalWaterElevationOnRightWall", Math.Min(Staging(1).S(NS).Water.Z, Staging(1).S(NS).Water.Zexc))


                    Dim WJSON = New List(Of Dictionary(Of String, Object))
                    For i = 0 To NW
                        ' Walls never active at any stage are left out of the recommendations, so
                        ' the list can be shorter than the wall count. wallNumber keeps the
                        ' 1-based position so entries still match their walls.
                        If WallIsActiveAtAnyStage(i) Then
                            Dim Item = New Dictionary(Of String, Object)
                            Item.Add("wallNumber", i + 1)
                            Item.Add("wallData", GetWallString(i, P3))
                            If UseRT_Wall(i) = False Then
                                Item.Add("recommendedWall", TG(i))
                                Item.Add("recommendedWallTypeClassIndex", TC(i))
                                Item.Add("recommendedWallTypeDeepEX", WallTypeClass.GetTypeDescription(TC(i)))
                            End If
                            WJSON.Add(Item)
                        End If
                    Next
                    '
                    EXCJSON.Add("wallRecommendations", WJSON)
                    JSON.Add("excavation", EXCJSON)
                ' Three or more walls. Every wall gets its length and X in wallDetails,
                ' supportMethods is always written, and unlike the two-wall branch no water
                ' elevations are reported.
                Case Else
                    '
                    Dim EXCJSON = New Dictionary(Of String, Object)
                    If IsTieredExcavation() Then
                        EXCJSON.Add("type", "Tiered excavation")
                        EXCJSON.Add("numberOfWallTiers", NW + 1)
                    End If
                    EXCJSON.Add("supportMethods", GetSupportsDetailedJSON(P3))
                    Dim WJWE = New List(Of Dictionary(Of String, Object))
                    For i = 0 To NW
                        WJWE.Add(New Dictionary(Of String, Object) From {
                            {"wallNumber", i + 1},
                            {"topOfWallElevation", Staging(i).MyWall.Top},
                            {"wallLength", Math.Round(GetMaxWallL(i), 3)},
                            {"xCoordinate", Math.Round(Staging(i).MyWall.X, 3)}
                        })
                    Next
                    EXCJSON.Add("wallDetails", WJWE)
                    '
                    Dim WJSON = New List(Of Dictionary(Of String, Object))
                    For i = 0 To NW
                        ' Same filtering and keys as the two-wall recommendations: inactive walls
                        ' are skipped, and class data appears only when UseRT_Wall is False.
                        If WallIsActiveAtAnyStage(i) Then
                            Dim Item = New Dictionary(Of String, Object)
                            Item.Add("wallNumber", i + 1)
                            Item.Add("wallData", GetWallString(i, P3))
                            If UseRT_Wall(i) = False Then
                                Item.Add("recommendedWall", TG(i))
                                Item.Add("recommendedWallTypeClassIndex", TC(i))
                                Item.Add("recommendedWallTypeDeepEX", WallTypeClass.GetTypeDescription(TC(i)))
                            End If
                            WJSON.Add(Item)
                        End If
                    Next
                    '
                    EXCJSON.Add("wallRecommendations", WJSON)
                    JSON.Add("excavation", EXCJSON)
            End Select
            '
            If Supports.Count > 0 Then
                Dim SJSON = New List(Of Dictionary(Of String, Object))
                ' x counts every support in Supports, including skipped ones, so numbers are
                ' 1-based positions and can have gaps. For example, if the second support is never
                ' active, the output runs 1, 3. supportNumber and supportId both take this value.
                Dim x As Integer = 0
                For Each sup In Supports
                    x += 1
                    Dim firstactivestage As Integer = sup.ReturnFirstActiveStage
                    ' A negative first active stage means the support is never installed, so it is
                    ' left out entirely.
                    If firstactivestage >= 0 Then
                        Dim supstring As String = sup.ReturnDeactivatedAfterInteger(firstactivestage)
                        Dim item As New Dictionary(Of String, Object)
                        item.Add("supportNumber", x)
                        item.Add("supportId", x)
                        item.Add("type", sup.Type)
                        item.Add("installedOnStage", firstactivestage)
                        item.Add("deactivationInfo", supstring)
                        ' Type codes outside 0 to 10 get no typeName. A type 0 support is named
                        ' Tierod when both wall indexes are valid and differ, so it joins two
                        ' walls. Only the Tieback form reports an angle.
                        Select Case sup.Type
                            Case 0
                                If sup.WallIndex >= 0 And sup.WallIndexEnd >= 0 And sup.WallIndexEnd <> sup.WallIndex Then
                                    item.Add("typeName", "Tierod")
                                Else
                                    item.Add("typeName", "Tieback")
                                    item.Add("angle", Math.Round(sup.Angle, 3))
                                    item.Add("angleDescription", "from -x axis")
                                End If
                            Case 1
                                item.Add("typeName", "Strut")
                            Case 2
                                item.Add("typeName", "Raker")
                                item.Add("angle", Math.Round(sup.Angle, 3))
                                item.Add("angleDescription", "from -x axis")
                            Case 3
                                item.Add("typeName", "Slab")
                                item.Add("isBaseSlab", sup.TreatedAsPlug)
                            Case 4
                                item.Add("typeName", "Fixed")
                            Case 5
                                item.Add("typeName", "Spring")
                            Case 6
                                item.Add("typeName", "Wale support")
                            Case 7
                                item.Add("typeName", "Pile")
                                item.Add("angle", Math.Round(sup.Angle, 3))
                                item.Add("angleDescription", "from -x axis")
                            Case 8
                                item.Add("typeName", "Steel grid")
                            Case 9
                                item.Add("typeName", "Geogrid")
                            Case 10
                                item.Add("typeName", "Geotextile")
                        End Select
                        ' Heel block connection is reported only for type 0 and type 2 supports.
                        If sup.Type = 0 Or sup.Type = 2 Then
                            item.Add("isConnectedToHeelBlock", sup.IsConnectedToHeelBlock)
                        End If
                        item.Add("elevation", Math.Round(sup.Z, 3))
                        item.Add("wallIndex", sup.WallIndex)
                        ' Indexes 0 and 1 get ordinal words, while higher ones use the plain
                        ' 1-based number; e.g. index 2 gives "3 wall".
                        Select Case sup.WallIndex
                            Case 0
                                item.Add("wallDescription", "1st wall")
                            Case 1
                                item.Add("wallDescription", "2nd wall")
                            Case Else
                                item.Add("wallDescription", sup.WallIndex + 1 & " wall")
                        End Select
                        ' A far-end wall is reported for types 0, 1 and 3 only when WallIndexEnd
                        ' is valid and differs from WallIndex.
                        If (sup.Type = 1 Or sup.Type = 3 Or sup.Type = 0) AndAlso (sup.WallIndexEnd >= 0 And sup.WallIndexEnd <> sup.WallIndex) Then
                            item.Add("connectedToWallIndex", sup.WallIndexEnd)
                            item.Add("connectedToWallDescription", sup.WallIndexEnd + 1 & " wall")
                        End If
                        ' isSlave is written only for types 1 and 3, and the basement-wall flag
                        ' appears only when it is True.
                        If sup.Type = 1 Or sup.Type = 3 Then
                            item.Add("isSlave", sup.IsSlave)
                            If sup.IsSlave = True Then item.Add("isConnectedToInternalBasementWalls", True)
                        End If
                        item.Add("horizontalSpacing", Math.Round(sup.S, 3))
                        item.Add("horizontalSpacingUnit", P3.GeneralInfo.UnitL)
                        ' sup.Index is read against a different project list depending on type and
                        ' subtype. Type 0 uses tiebacks or helical anchors, types 1 and 2 use one
                        ' of three strut section lists, and type 3 uses slabs, so the index must
                        ' point into the matching list.
                        Select Case sup.Type
                            Case 0
                                item.Add("isHelicalAnchor", sup.IsHelicalAnchor)
                                If sup.IsHelicalAnchor = False Then
                                    Dim tieitem = New Dictionary(Of String, Object)
                                    tieitem.Add("description", ReturnTiebackDescription(P3.Tiebacks(sup.Index), P3))
                                    item.Add("tiebackDetails", tieitem)
                                Else
                                    item.Add("helicalAnchorName", P3.HelicalAnchors(sup.Index).Name)
                                End If
                            Case 1, 2
                                item.Add("strutSectionType", sup.StrutSectionType)  '0=steel, 1=hydraulic, 2=timber
                                Select Case sup.StrutSectionType
                                    Case 0
                                        item.Add("strutSectionTypeDescription", "Steel")
                                        item.Add("steelSectionName", P3.Struts(sup.Index).name)
                                    Case 1
                                        item.Add("strutSectionTypeDescription", "Hydraulic/Mechanical")
                                        item.Add("hydraulicSectionName", P3.HydraulicStruts(sup.Index).Name)
                                    Case 2
                                        item.Add("strutSectionTypeDescription", "Timber")
                                        item.Add("timberSectionName", P3.TimberStrutSections(sup.Index).Name)
                                End Select
                            Case 3
                                Dim slablinete = New Dictionary(Of String, Object)
                                ' Slab thickness is rounded to the project's RoundDX decimal
                                ' places rather than the fixed three used elsewhere, and is
                                ' reported with the UnitD unit.
                                slablinete.Add("thickness", Math.Round(P3.Slabs(sup.Index).H, P3.GeneralInfo.RoundDX))
                                slablinete.Add("thicknessUnit", P3.GeneralInfo.UnitD)
                                item.Add("slabDetails", slablinete)
                        End Select
                        ' A text form of the same support is added alongside the structured keys.
                        item.Add("stringDescription", sup.GetDetailedDescription(P3, True))
                        SJSON.Add(item)
                    End If
                Next
                ' The supports key is absent when the section has no supports. It is present with
                ' an empty list when every support is inactive.
                JSON.Add("supports", SJSON)
            End If
            '
            '
            Dim SCSElements As New Dictionary(Of String, Object)
            '
            If HasTiedowns() Then

                ' Each special element is always written with a present flag, and with a
                ' description only when present. Consumers can therefore test present without
                ' first checking that the key exists.
                SCSElements.Add("tiedowns", New Dictionary(Of String, Object) From {
                               {"present", True},
                               {"description", "Tiedowns connecting a slab to prevent uplift"}
                    })

            Else
                SCSElements.Add("tiedowns", New Dictionary(Of String, Object) From {
                               {"present", False}
                    })

            End If
            If HasPilesOnSlabSupport() Then

                SCSElements.Add("pilesOnSlab", New Dictionary(Of String, Object) From {
                               {"present", True},
                               {"description", "Piles connected to slab"}
                    })

            Else

                SCSElements.Add("pilesOnSlab", New Dictionary(Of String, Object) From {
                               {"present", False}
                    })

            End If
            If HasPileElementsInSoil() Then

                SCSElements.Add("pileElementsInSoil", New Dictionary(Of String, Object) From {
                   {"present", True},
                   {"description", "Pile elements in soil, either existing or for landslide stabilization"}
        })

            Else

                SCSElements.Add("pileElementsInSoil", New Dictionary(Of String, Object) From {
                   {"present", False}
        })

            End If

            If HasSoilNails() Then
                ' count comes from NumberOfSoilNails and can exceed the number of examples listed
                ' below.
                Dim soilnailDescription As New Dictionary(Of String, Object) From {
                    {"present", True},
                    {"count", NumberOfSoilNails()}, ' Numeric value for soil nails
                    {"description", "Soil nails for ground reinforcement"}
                }
                If SoilNails.Count > 0 Then
                    Dim ListOfSoilNails As New List(Of Object)

                    ' Soil nail examples are the SoilNails entries whose end point (X2, Z2) is not
                    ' in rock at stage NS, checked against MOD_3D_Project.Project3D rather than
                    ' P3. At most five are listed, because e counts only listed nails and the loop
                    ' exits at five.
                    Dim e As Integer = 0
                    For Each sn As MOD_SlopeStabl.SoilNail In SoilNails
                        If PointIsInRock(NS, sn.X2, sn.Z2, MOD_3D_Project.Project3D) = False Then
                            Dim soilnailinfo As New Dictionary(Of String, Object)
                            soilnailinfo.Add("x1", sn.X)
                            soilnailinfo.Add("z1", sn.Z)
                            soilnailinfo.Add("x2", sn.X2)
                            soilnailinfo.Add("z2", sn.Z2)
                            ListOfSoilNails.Add(soilnailinfo)
                            e += 1
                            If e >= 5 Then
                                Exit For
                            End If
                        End If
                    Next
                    ' examples is added only if at least one nail qualified, so a section whose
                    ' nails all end in rock has no examples key here.
                    If ListOfSoilNails.Count > 0 Then
                        soilnailDescription.Add("examples", ListOfSoilNails)
                    End If
                End If
                SCSElements.Add("soilNails", soilnailDescription)

            Else

                SCSElements.Add("soilNails", New Dictionary(Of String, Object) From {
                               {"present", False}
                    })

            End If
            If HasRockBolts() Then
                Dim rockbolts As New Dictionary(Of String, Object) From {
                    {"present", True},
                    {"count", NumberOfRockBolts()}, ' Numeric value for rock bolts
                    {"description", "Rock bolts for rock mass stabilization or excavation below the wall"}
                }
                ' Rock bolts are not a separate collection. They are the SoilNails entries whose
                ' end point lies in rock at stage NS, with the same five-item cap and the same
                ' omission of an empty examples list.
                If SoilNails.Count > 0 Then
                    Dim ListOfRockBolts As New List(Of Object)

                    Dim e As Integer = 0
                    For Each sn As MOD_SlopeStabl.SoilNail In SoilNails
                        If PointIsInRock(NS, sn.X2, sn.Z2, MOD_3D_Project.Project3D) = True Then
                            Dim soilnailinfo As New Dictionary(Of String, Object)
                            soilnailinfo.Add("x1", sn.X1)
                            soilnailinfo.Add("z1", sn.Z1)
                            soilnailinfo.Add("x2", sn.X2)
                            soilnailinfo.Add("z2", sn.Z2)
                            ListOfRockBolts.Add(soilnailinfo)
                            e += 1
                            If e >= 5 Then
                                Exit For
                            End If
                        End If
                    Next
                    If ListOfRockBolts.Count > 0 Then
                        rockbolts.Add("examples", ListOfRockBolts)
                    End If
                End If
                SCSElements.Add("rockBolts", rockbolts)

            Else

                SCSElements.Add("rockBolts", New Dictionary(Of String, Object) From {
                               {"present", False}
                    })

            End If
            If HasSoilImprovement(P3) Then

                SCSElements.Add("soilImprovement", New Dictionary(Of String, Object) From {
                               {"present", True},
                               {"description", "Soil improvement techniques applied to enhance soil properties"}
                    })

            Else

                SCSElements.Add("soilImprovement", New Dictionary(Of String, Object) From {
                               {"present", False}
                    })

            End If
            JSON.Add("specialStructuralElements", SCSElements)
            '
            If IncludeAnalysisSummary = True Then
                ' When the section is not calculated, both keys hold the text Not calculated, so
                ' consumers may get a string where they would otherwise get a list.
                If IsCalculated Then
                    ' If IncludeAnalysisSummary Is True and IsCalculated Is True then
                    ' proceed with adding analysis results to the JSON:
                    Dim analysistypelist = New List(Of Object)

                    'Analysis results FOR Walls:
                    For i = 0 To GetNumberOfWalls()
                        ' GetNumberOfWalls again gives the highest wall index, so the list has one
                        ' entry per wall in wall order.
                        Dim analysisJSON = AnalysisResultsToJSON(i, P3)
                        ' Deserialize analysisJSON and then add to the list
                        Dim deserializedAnalysis = JsonConvert.DeserializeObject(analysisJSON)
                        ' AnalysisResultsToJSON returns JSON text, and deserializing it into a
                        ' token tree makes the final serialization nest it as structured data.
                        ' Adding the raw string would embed it as one escaped string instead.
                        analysistypelist.Add(deserializedAnalysis)
                    Next
                    JSON.Add("analysisResults", analysistypelist)

                    'Analysis warnings:
                    Dim WarningsJSON = AddAnalysisWarningsToJSON()
                    ' Warnings are added exactly as AddAnalysisWarningsToJSON returns them.
                    JSON.Add("analysisWarnings", WarningsJSON)

                Else

                    JSON.Add("analysisResults", "Not calculated")
                    JSON.Add("analysisWarnings", "Not calculated")

                End If

            End If

            'Return a description in a JSON format:
            Return JsonConvert.SerializeObject(JSON, Formatting.Indented)
            '

        End Function

        ''' <summary>
        ''' Turns the text from GenerateCoordinateDescriptions back into a profile type plus a list
        ''' of x/z points, matching its exact phrases. A horizontal surface returns only the type,
        ''' with no points key.
        ''' </summary>
        Private Function ParseCoordinateDescription(coordDesc As String) As Dictionary(Of String, Object)
            Dim coordJSON = New Dictionary(Of String, Object)

            ' Check for horizontal surface condition
            If coordDesc.Contains("ground surface is horizontal") Then
                coordJSON.Add("type", "horizontal")
                Return coordJSON
            End If

            ' Handle uniform slope angles condition
            If coordDesc.Contains("uniform slope angles") Then
                coordJSON.Add("type", "uniform_slope")
            Else
                coordJSON.Add("type", "irregular")
            End If

            ' Parse individual points
            Dim points = New List(Of Dictionary(Of String, Double))
            ' Lines are split on CR LF only. Text using bare line feeds would arrive as one line,
            ' and only its first point would be found.
            Dim lines = coordDesc.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

            For Each line In lines
                If line.StartsWith("Point ") Then
                    Dim pointJson = New Dictionary(Of String, Double)

                    ' A line such as Point 1: x= 0.5, z= 10.2 gives x = 0.5, read between x= and
                    ' the next comma, and z = 10.2, read from everything after z=. Double.Parse
                    ' uses the current culture and throws on text it cannot read.
                    Dim xStart As Integer = line.IndexOf("x= ") + 3
                    Dim xEnd As Integer = line.IndexOf(",", xStart)
                    Dim x As Double = Double.Parse(line.Substring(xStart, xEnd - xStart).Trim())

                    Dim zStart As Integer = line.IndexOf("z= ") + 3
                    Dim z As Double = Double.Parse(line.Substring(zStart).Trim())

                    pointJson.Add("x", x)
                    pointJson.Add("z", z)

                    Dim pointNumberStart = line.IndexOf("Point ") + 6
                    Dim pointNumberEnd = line.IndexOf(":", pointNumberStart)
                    Dim pointNumber = Integer.Parse(line.Substring(pointNumberStart, pointNumberEnd - pointNumberStart).Trim())

                    ' Points keep the order of their lines in the text, which is the only ordering
                    ' the output carries.
                    points.Add(pointJson)
                ElseIf line.Contains("Wall ") And line.Contains("starts at") Then
                    ' Only the single character after Wall is read as the number, e.g. Wall 2
                    ' starts at gives wall2StartsAfterLastPoint. A second line for the same wall
                    ' number makes Add throw.
                    Dim wallNumber As Integer = Integer.Parse(line.Substring(line.IndexOf("Wall ") + 5, 1).Trim())
                    coordJSON.Add("wall" & wallNumber & "StartsAfterLastPoint", True)

                End If
            Next

            ' points is written even when empty for uniform and irregular profiles.
            coordJSON.Add("points", points)

            Return coordJSON
        End Function


    End Class

End Module

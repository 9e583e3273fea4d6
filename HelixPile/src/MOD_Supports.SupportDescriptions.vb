' Builds text and dictionary descriptions of a support, and also handles its stage activation,
' soil-reinforcement point layout and reinforcement factor. The three description methods share
' one type-name mapping and one wall-ordinal suffix. The detailed text and JSON forms also look up
' section data in the project's collections, using Me.Index with the collection chosen by support
' type. ReturnInstallationStage and ActivateFrom read and write the per-stage IsActive flags.
' SetSoilReinfElementsAllStages fills one result per stage through SetSoilReinfElements.
' Return_FS_SoilReinforcement picks a factor either from the user code or from the design
' section's stage data.
Partial Module MOD_Supports
    Partial Public Class Support
        Public Function GetDescription(Optional IncludeElevationEtc As Boolean = True) As String
            Dim s As String = ""
            Select Case Me.Type
                Case MOD_Supports.SupportType.Tieback
                    s = "Tieback"
                Case MOD_Supports.SupportType.Strut
                    s = "Strut"
                Case MOD_Supports.SupportType.Raker
                    s = "Raker"
                Case MOD_Supports.SupportType.Slab
                    s = "Slab"
                Case MOD_Supports.SupportType.Fixed
                    s = "Fixed"
                Case MOD_Supports.SupportType.Spring
                    s = "Spring"
                Case MOD_Supports.SupportType.WaleSupport
                    s = "Wale support"
                Case MOD_Supports.SupportType.Pile
                    s = "Pile"
                Case MOD_Supports.SupportType.SteelGrid
                    s = "steel grid"
                Case MOD_Supports.SupportType.Geogrid
                    s = "geogrid"
                Case MOD_Supports.SupportType.Geotextile
                    s = "geotextile"
            End Select
            ' The heelblock note applies only to type value 0 and Raker, and only when
            ' IsConnectedToHeelBlock is set. Or evaluates both sides, so Type is compared twice
            ' even when the first test matches.
            If (Me.Type = 0 Or Me.Type = MOD_Supports.SupportType.Raker) And Me.IsConnectedToHeelBlock Then

                s = s + " connected to heelblock"
            End If
            If IncludeElevationEtc Then
                s = s + " @El. " + System.Math.Round(Me.Z, 3).ToString
                ' Only indices 0 and 1 get English ordinals. Any other index prints index+1
                ' followed by " wall", so WallIndex 2 gives ", 3 wall" and WallIndex -1 gives ", 0
                ' wall".
                Select Case Me.WallIndex
                    Case 0
                        s = s + ", 1st wall"
                    Case 1
                        s = s + ", 2nd wall"
                    Case Else
                        s = s + ", " + (Me.WallIndex + 1).ToString + " wall"
                End Select
            End If
            Return s
        End Function
        ''' <summary>
        ''' Longer text form. Spacing and section details are added only inside the
        ''' IncludeElevationEtc block, so passing False returns just the type text and heelblock
        ''' note. P3 supplies the units and the collections that Me.Index points into.
        ''' </summary>
        Public Function GetDetailedDescription(ByRef P3 As Project3D_Deep, Optional IncludeElevationEtc As Boolean = True) As String
            Dim s As String = ""
            Select Case Me.Type
                Case MOD_Supports.SupportType.Tieback

                    s = "Tieback"
                    ' A tieback whose two wall indices are both set and different spans between
                    ' walls and is named Tierod. Only a single-wall tieback reports its angle.
                    If Me.WallIndex >= 0 And Me.WallIndexEnd >= 0 And Me.WallIndexEnd <> Me.WallIndex Then
                        s = "Tierod"
                    Else
                        s = s + " at angle " + System.Math.Round(Me.Angle, 3).ToString + " from -x axis"
                    End If
                Case MOD_Supports.SupportType.Strut
                    s = "Strut"
                Case MOD_Supports.SupportType.Raker
                    s = "Raker"
                    s = s + " at angle " + System.Math.Round(Me.Angle, 3).ToString + " from -x axis"
                Case MOD_Supports.SupportType.Slab
                    s = "Slab"
                Case MOD_Supports.SupportType.Fixed
                    s = "Fixed"
                Case MOD_Supports.SupportType.Spring
                    s = "Spring"
                Case MOD_Supports.SupportType.WaleSupport
                    s = "Wale support"
                Case MOD_Supports.SupportType.Pile

                    s = "Pile"
                    s = s + " at angle " + System.Math.Round(Me.Angle, 3).ToString + " from -x axis"
                Case MOD_Supports.SupportType.SteelGrid
                    s = "steel grid"
                Case MOD_Supports.SupportType.Geogrid
                    s = "geogrid"
                Case MOD_Supports.SupportType.Geotextile
                    s = "geotextile"
            End Select
            If (Me.Type = 0 Or Me.Type = MOD_Supports.SupportType.Raker) And Me.IsConnectedToHeelBlock Then

                s = s + " connected to heelblock"
            End If
            If IncludeElevationEtc Then
                s = s + " @El. " + System.Math.Round(Me.Z, 3).ToString
                Select Case Me.WallIndex
                    Case 0
                        s = s + ", 1st wall"
                    Case 1
                        s = s + ", 2nd wall"
                    Case Else
                        s = s + ", " + (Me.WallIndex + 1).ToString + " wall"
                End Select
                ' The far wall is printed 1-based. For example, WallIndexEnd 1 gives "connected to
                ' wall 2".
                If (Me.Type = MOD_Supports.SupportType.Strut Or Me.Type = MOD_Supports.SupportType.Slab Or Me.Type = MOD_Supports.SupportType.Tieback) AndAlso (Me.WallIndexEnd >= 0 And Me.WallIndexEnd <> Me.WallIndex) Then
                    s = s + " connected to wall " + (Me.WallIndexEnd + 1).ToString
                End If
                If (Me.Type = MOD_Supports.SupportType.Strut Or Me.Type = MOD_Supports.SupportType.Slab) And IsSlave Then
                    s = s + ", connected to internal basement walls"
                End If
                ' The unit is appended right after the rounded number with no space. With S = 2.5
                ' and a UnitL of "m", this gives "s= 2.5m".
                s = s + " horizontal spacing s= " + System.Math.Round(Me.S, 3).ToString + P3.GeneralInfo.UnitL

                ' Me.Index points into a different project collection depending on type and
                ' section type. It must be valid for the collection chosen here, or the lookup
                ' fails.
                Select Case Me.Type
                    Case MOD_Supports.SupportType.Tieback
                        If Not Me.IsHelicalAnchor Then
                            s = s + " " + MOD_Tiebacks.ReturnTiebackDescription(P3.Tiebacks(Me.Index), P3)
                        Else
                            s = s + " helical tieback: " + P3.HelicalAnchors(Me.Index).Name
                        End If
                    Case MOD_Supports.SupportType.Strut, MOD_Supports.SupportType.Raker
                        Select Case Me.StrutSectionType
                            Case MOD_Supports.StrutSectionTypeEnum.Steel
                                s = s + " steel section: " + P3.Struts(Me.Index).name
                            Case MOD_Supports.StrutSectionTypeEnum.Mechanical
                                s = s + " hydraulic/mechanical section: " + P3.HydraulicStruts(Me.Index).Name '1=hidraulic , 0=steel
                            Case MOD_Supports.StrutSectionTypeEnum.Timber
                                s = s + " timber strut section: " + P3.TimberStrutSections(Me.Index).Name
                        End Select
                    Case MOD_Supports.SupportType.Slab

                        ' Slab thickness is rounded to the project's RoundDX digits and shown in
                        ' UnitD, not in the length unit used for spacing.
                        s = s + " slab thick= " + System.Math.Round(P3.Slabs(Me.Index).H, P3.GeneralInfo.RoundDX).ToString + " " + P3.GeneralInfo.UnitD


                End Select
            End If
            Return s

        End Function
        ''' <summary>
        ''' Same facts as GetDetailedDescription, but as keyed values with raw numbers. Unlike the
        ''' text form, location, spacing and section keys are always added. Each key is added at
        ''' most once per call, which Dictionary.Add requires, since it throws on a duplicate key.
        ''' </summary>
        Public Function GetDetailedDescriptionJSON(ByRef P3 As Project3D_Deep, ByRef MyID As String) As Dictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)

            ' Basic information
            result.Add("supportId", MyID)
            ' Stores the enum value itself; the readable name goes under typeName.
            result.Add("type", Me.Type)

            ' Support type specific info
            Select Case Me.Type
                Case MOD_Supports.SupportType.Tieback
                    ' For a Tierod, no angle or length keys are written, so readers must not
                    ' expect them for every tieback.
                    If Me.WallIndex >= 0 And Me.WallIndexEnd >= 0 And Me.WallIndexEnd <> Me.WallIndex Then
                        result.Add("typeName", "Tierod")
                    Else
                        result.Add("typeName", "Tieback")
                        result.Add("angle", System.Math.Round(Me.Angle, 3))
                        result.Add("freeLength", System.Math.Round(Me.Lfree, 3))
                        result.Add("fixedLength", System.Math.Round(Me.Lfix, 3))
                        result.Add("angleDescription", "from -x axis")
                    End If
                Case MOD_Supports.SupportType.Strut
                    result.Add("typeName", "Strut")
                    result.Add("Length", System.Math.Round(Me.Lfree, 3))
                Case MOD_Supports.SupportType.Raker
                    result.Add("typeName", "Raker")
                    result.Add("Length", System.Math.Round(Me.Lfree, 3))
                    result.Add("angle", System.Math.Round(Me.Angle, 3))
                    result.Add("angleDescription", "from -x axis")
                Case MOD_Supports.SupportType.Slab
                    result.Add("typeName", "Slab")
                    result.Add("Length", System.Math.Round(Me.Lfree, 3))
                Case MOD_Supports.SupportType.Fixed
                    result.Add("typeName", "Fixed")
                Case MOD_Supports.SupportType.Spring
                    result.Add("typeName", "Spring")
                Case MOD_Supports.SupportType.WaleSupport
                    result.Add("typeName", "Wale support")
                Case MOD_Supports.SupportType.Pile
                    result.Add("typeName", "Pile")
                    result.Add("freeLength", System.Math.Round(Me.Lfree, 3))
                    result.Add("fixedLength", System.Math.Round(Me.Lfix, 3))
                    result.Add("angle", System.Math.Round(Me.Angle, 3))
                    result.Add("angleDescription", "from -x axis")
                Case MOD_Supports.SupportType.SteelGrid
                    result.Add("typeName", "Steel grid")
                    result.Add("freeLength", System.Math.Round(Me.Lfree, 3))
                    result.Add("fixedLength", System.Math.Round(Me.Lfix, 3))
                Case MOD_Supports.SupportType.Geogrid
                    result.Add("typeName", "Geogrid")
                    result.Add("freeLength", System.Math.Round(Me.Lfree, 3))
                    result.Add("fixedLength", System.Math.Round(Me.Lfix, 3))
                Case MOD_Supports.SupportType.Geotextile
                    result.Add("typeName", "Geotextile")
                    result.Add("freeLength", System.Math.Round(Me.Lfree, 3))
                    result.Add("fixedLength", System.Math.Round(Me.Lfix, 3))
            End Select

            ' Heelblock info
            If Me.Type = 0 Or Me.Type = MOD_Supports.SupportType.Raker Then
                result.Add("isConnectedToHeelBlock", Me.IsConnectedToHeelBlock)
            End If

            ' Location information
            result.Add("elevation", System.Math.Round(Me.Z, 3))
            result.Add("wallIndex", Me.WallIndex)

            Select Case Me.WallIndex
                Case 0
                    result.Add("wallDescription", "1st wall")
                Case 1
                    result.Add("wallDescription", "2nd wall")
                Case Else
                    ' Same ordinal rule as the text forms: index 2 becomes "3 wall".
                    result.Add("wallDescription", (Me.WallIndex + 1).ToString + " wall")
            End Select

            ' Connection information for specific support types
            If (Me.Type = MOD_Supports.SupportType.Strut Or Me.Type = MOD_Supports.SupportType.Slab Or Me.Type = MOD_Supports.SupportType.Tieback) AndAlso (Me.WallIndexEnd >= 0 And Me.WallIndexEnd <> Me.WallIndex) Then
                result.Add("connectedToWallIndex", Me.WallIndexEnd)
                result.Add("connectedToWallDescription", (Me.WallIndexEnd + 1).ToString + " wall")
            End If

            ' isSlave is always present for struts and slabs. The extra internal-basement flag
            ' appears only when isSlave is True.
            If Me.Type = MOD_Supports.SupportType.Strut Or Me.Type = MOD_Supports.SupportType.Slab Then
                result.Add("isSlave", Me.IsSlave)
                If Me.IsSlave Then
                    result.Add("isConnectedToInternalBasementWalls", True)
                End If
            End If

            result.Add("horizontalSpacing", System.Math.Round(Me.S, 3))
            result.Add("horizontalSpacingUnit", P3.GeneralInfo.UnitL)

            ' Section specific information
            Select Case Me.Type
                ' Non-helical tiebacks reuse the text description from MOD_Tiebacks wrapped in a
                ' nested dictionary. Helical ones only report the anchor name.
                Case MOD_Supports.SupportType.Tieback
                    result.Add("isHelicalAnchor", Me.IsHelicalAnchor)
                    If Not Me.IsHelicalAnchor Then
                        Dim tiebackDetails As New Dictionary(Of String, Object)
                        tiebackDetails.Add("description", MOD_Tiebacks.ReturnTiebackDescription((P3.Tiebacks(Me.Index)), P3))
                        result.Add("tiebackDetails", tiebackDetails)
                    Else
                        result.Add("helicalAnchorName", P3.HelicalAnchors(Me.Index).Name)
                    End If
                Case MOD_Supports.SupportType.Strut, MOD_Supports.SupportType.Raker
                    result.Add("strutSectionType", Me.StrutSectionType)
                    Select Case Me.StrutSectionType
                        Case MOD_Supports.StrutSectionTypeEnum.Steel
                            result.Add("strutSectionTypeDescription", "Steel")
                            result.Add("steelSectionName", P3.Struts(Me.Index).name)
                        Case MOD_Supports.StrutSectionTypeEnum.Mechanical
                            result.Add("strutSectionTypeDescription", "Hydraulic/Mechanical")
                            result.Add("hydraulicSectionName", P3.HydraulicStruts(Me.Index).Name)
                        Case MOD_Supports.StrutSectionTypeEnum.Timber
                            result.Add("strutSectionTypeDescription", "Timber")
                            result.Add("timberSectionName", P3.TimberStrutSections(Me.Index).Name)
                    End Select
                Case MOD_Supports.SupportType.Slab
                    Dim slabDetails As New Dictionary(Of String, Object)
                    slabDetails.Add("thickness", System.Math.Round(P3.Slabs(Me.Index).H, P3.GeneralInfo.RoundDX))
                    slabDetails.Add("thicknessUnit", P3.GeneralInfo.UnitD)
                    result.Add("slabDetails", slabDetails)
            End Select

            Return result
        End Function
        ''' <summary>
        ''' Maps 0, 1 and 2 to names; any other integer, including negatives, yields "Unknown".
        ''' </summary>
        Public Shared Function GetStrutSectionTypeDescription(strutSectionType As Integer) As String
            Select Case strutSectionType
                Case 0 : Return "Steel"
                Case 1 : Return "Hydraulic/Mechanical"
                Case 2 : Return "Timber"
                Case Else : Return "Unknown"
            End Select
        End Function

        ''' <summary>
        ''' Returns the first stage index whose IsActive flag is set. For example, {False, False,
        ''' True, True} gives 2. Returns -1 when the array is Nothing or no stage is active.
        ''' </summary>
        Public Function ReturnInstallationStage() As Integer
            If Me.IsActive Is Nothing Then Return -1

            Dim iST As Integer
            With Me
                For iST = 0 To .IsActive.GetUpperBound(0)
                    If .IsActive(iST) Then Return iST
                Next
            End With
            Return -1
        End Function
        ''' <summary>
        ''' Marks every stage from MyN1 to the last as active and leaves earlier stages unchanged.
        ''' The start is clamped to the upper bound, so with stages 0..5 and MyN1 = 7 only stage 5
        ''' is set.
        ''' </summary>
        Public Sub ActivateFrom(ByRef MyN1 As Integer)
            Dim iST As Integer
            With Me
                For iST = Math.Min(MyN1, .IsActive.GetUpperBound(0)) To IsActive.GetUpperBound(0)
                    .IsActive(iST) = True

                Next

            End With
        End Sub
        ''' <summary>
        ''' Stages run from 0 to nST inclusive, giving nST+1 results. With ResetResults the list is
        ''' rebuilt from new objects; otherwise existing entries are rewritten in place, which needs
        ''' at least nST+1 entries already present. Every stage gets the same geometry, because the
        ''' inputs do not vary with the stage.
        ''' </summary>
        Public Sub SetSoilReinfElementsAllStages(ByRef iDIV As Integer, ByRef DX1 As Double, ByRef nST As Integer, Optional ResetResults As Boolean = True)
            If ResetResults Then

                Me.SoilReinfResults.Clear()
                Dim iST As Integer
                For iST = 0 To nST
                    Dim v1 As New SoilReinforcementStageResult
                    Me.SetSoilReinfElements(iDIV, DX1, v1)
                    Me.SoilReinfResults.Add(v1)
                Next
            Else
                Dim iST As Integer
                For iST = 0 To nST
                    Me.SetSoilReinfElements(iDIV, DX1, Me.SoilReinfResults(iST))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Lays out points along the reinforcement element into v. Point 0 is the head, point 1 is
        ''' the end of the free length, point 2 repeats point 1 to start the fixed part, and points
        ''' 3..iNN divide the fixed length evenly.
        ''' </summary>
        Public Sub SetSoilReinfElements(ByRef iDIV As Integer, ByRef DX1 As Double, ByRef v As SoilReinforcementStageResult)

            Dim iNN As Integer
            ' DX1 must be positive. Assigning the Double quotient to an Integer rounds it to the
            ' nearest whole number, with halves going to the even value.
            iNN = (Me.Lfree + Me.Lfix) / DX1
            iNN = Math.Max(iNN, iDIV)
            iNN += 1
            ' Worked count: Lfree 2, Lfix 4, DX1 0.5, iDIV 5 gives 12, max with 5 keeps 12, +1
            ' makes 13, and the floor of 4 keeps 13. The floor guarantees indices 0..3 exist for
            ' the fixed points below.
            iNN = Math.Max(iNN, 4)
            v.Resize(iNN)

            With Me
                v.Xi(0) = .X
                v.Zi(0) = .Z
                ' The free end is stepped back along Angle in degrees. A positive angle lowers
                ' both X and Z, so Angle 0 gives a horizontal element running toward -x.
                v.Xi(1) = .X - .Lfree * System.Math.Cos(.Angle * System.Math.PI / 180)
                v.Zi(1) = .Z - .Lfree * System.Math.Sin(.Angle * System.Math.PI / 180)
                v.Xi(2) = v.Xi(1)
                v.Zi(2) = v.Zi(1)
                For I = 3 To iNN
                    v.Xi(I) = v.Xi(2) - .Lfix * (I - 2) / (iNN - 2) * System.Math.Cos(.Angle * System.Math.PI / 180)
                    v.Zi(I) = v.Zi(2) - .Lfix * (I - 2) / (iNN - 2) * System.Math.Sin(.Angle * System.Math.PI / 180)
                Next
            End With
        End Sub
        ''' <summary>
        ''' Has no declared return type, so it returns Object holding a Double. Only DS.Staging(0)
        ''' is read, and MyN selects its entry in S. Types other than steel grid, geogrid and
        ''' geotextile keep the default of 1.
        ''' </summary>
        Public Function Return_FS_SoilReinforcement(ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim FS As Double = 1

            ' When the user code enables its own reinforcement factors, the stage's EQ_Use flag
            ' chooses between the static and seismic value.
            If TempUserCode.S(0).UseSoilReinf_FS Then
                Select Case Me.Type
                    Case MOD_Supports.SupportType.SteelGrid
                        ' A SteelGrid support whose SteelStrips entry is not flagged Is_SteelGrid
                        ' is treated as a strip and takes the strip factors.
                        If Not P3.SteelStrips(Me.Index).Is_SteelGrid Then
                            If Not DS.Staging(0).S(MyN).EQ_Use Then
                                FS = TempUserCode.S(0).FS_SteelStrip_Static
                            Else
                                FS = TempUserCode.S(0).FS_SteelStrip_Eq
                            End If

                        Else
                            If Not DS.Staging(0).S(MyN).EQ_Use Then
                                FS = TempUserCode.S(0).FS_SteelGrid_Static
                            Else
                                FS = TempUserCode.S(0).FS_SteelGrid_Eq
                            End If
                        End If

                    Case MOD_Supports.SupportType.Geogrid, MOD_Supports.SupportType.Geotextile

                        If Not DS.Staging(0).S(MyN).EQ_Use Then
                            FS = TempUserCode.S(0).FS_Geosynthetics_Static
                        Else
                            FS = TempUserCode.S(0).FS_Geosynthetics_Eq
                        End If


                End Select

            Else
                Select Case Me.Type
                    Case MOD_Supports.SupportType.SteelGrid

                        FS = MOD_SteelCodes.SteelCodes(DS.MySupportSteelCodeULT).Rtb
                        ' Without user factors, steel reinforcement takes the value from the
                        ' stage's tieback strength factor. The call uses the permanence flag, the
                        ' section's steel code and the strip's Fy, so the value assigned just
                        ' above is replaced.
                        FS = DS.Staging(0).S(MyN).ReturnTiebackSTRfactor(Me.IsPermanent, MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex), 1, P3.SteelStrips(Me.Index).Fy, DS.ProjectInfo)

                    Case MOD_Supports.SupportType.Geogrid, MOD_Supports.SupportType.Geotextile
                        ' Geosynthetics take the stage's PHI_MSE_REINF_STR directly.
                        FS = DS.Staging(0).S(MyN).PHI_MSE_REINF_STR
                End Select
            End If
            Return FS
        End Function

    End Class
End Module

' Keeps the program's user settings in an XML file at settingsPath and moves them between that
' file and the shared application state. The private local_ fields are a staging copy.
' ReadSettingsFromFile resets them with SetDefaultValues, overrides them from whatever elements
' the file holds, then AssignValuesToEnvironment pushes them into the globals, every design
' section and the DrawResultsSettings slots. WriteSettingsToFile goes the other way:
' ReadValuesFromEnvironment pulls the globals into the staging fields before a fresh document is
' built and saved. Diagram choices are stored as small index codes, so the decoding in
' AssignValuesToEnvironment and the encoding in ReadValuesFromEnvironment must stay inverse to
' each other.
Imports System.Xml

''' <summary>
''' Every member is shared module state. ReadSettingsFromFile and WriteSettingsToFile are the only
''' public entry points, and each runs its private helpers in a fixed order around the staging
''' fields.
''' </summary>
Module MOD_Settings
    ' contains options for local environment data
    Public settingsPath As String = ParentDirectory + "TXTdata\Default.xml"
    ''' <summary>
    ''' The local_ fields are private to the module (declared with Dim) and only hold values in
    ''' transit. They carry defaults or file values on the way to the environment, or environment
    ''' values on the way to the file.
    ''' </summary>
    Dim local_DefaultLogoFile As String
    Dim local_DefaultCompany As String
    Dim local_DefaultEngineer As String
    Dim local_LangNumber As Integer
    Dim local_UnitSystem As Integer
    Dim local_Autosave As Boolean
    Dim local_AutoSaveTime As Integer
    Dim local_Auto_SoikKo_Paratie As Boolean
    Dim local_UseCodeMode As Boolean
    Dim local_CodeModeIndex As Integer
    ''' <summary>
    ''' Neither stack type has its own element in the file. SetDefaultValues sets both to 0 and
    ''' ReadValuesFromEnvironment copies them from the current design section; the file carries them
    ''' only in encoded form, through local_graphsIndex.
    ''' </summary>
    Dim local_StackDiagramsTypeL As Integer
    Dim local_StackDiagramsTypeR As Integer
    Dim local_SizeStandard As Integer
    Dim local_Show_AnalysisSummary As Boolean
    Dim local_ShowAxes As Boolean
    Dim local_Show_KpKaValues As Boolean
    Dim local_Show_Soil_CF As Boolean
    Dim local_ShowBoringOnSide As Boolean
    Dim local_Show_Assumptions As Boolean
    ''' <summary>
    ''' These initializers give the same three fonts that SetDefaultValues creates.
    ''' ReadSettingsFromFile replaces them anyway, since it calls SetDefaultValues first.
    ''' </summary>
    Dim local_MyFontSmall As Font = New Font(FontFamily.GenericSansSerif, 7, FontStyle.Regular)
    Dim local_MyFontMedium As Font = New Font(FontFamily.GenericSansSerif, 8, FontStyle.Regular)
    Dim local_MyFontLarge As Font = New Font(FontFamily.GenericSansSerif, 10, FontStyle.Regular)
    Dim local_EnableWallFrictionAdjust As Boolean
    Dim local_EnableSlopeAngleAdjust As Boolean
    Dim local_EnableEqKpChanges As Boolean
    Dim local_ReadMetricSteelMemberDatabase As Boolean
    Dim local_UseWorkDirectory As Boolean
    Dim local_WorkDirectory As String
    ''' <summary>
    ''' local_CustomType, local_FillSeries and local_ShowArrows have no element in the file. On the
    ''' read path they carry the SetDefaultValues values (1, True, True) into DrawResultsSettings,
    ''' where later steps of AssignValuesToEnvironment overwrite the same slots from the index
    ''' codes.
    ''' </summary>
    Dim local_CustomType As Integer
    Dim local_FillSeries As Boolean
    Dim local_ShowArrows As Boolean
    ''' <summary>
    ''' Encoded diagram choices: moments use 0 to 2, pressures 0 to 3 and graphs 0 to 4.
    ''' ReadValuesFromEnvironment produces these codes and AssignValuesToEnvironment turns them back
    ''' into drawing flags.
    ''' </summary>
    Dim local_momentDiagramsIndex As Integer
    Dim local_pressureDiagramsIndex As Integer
    Dim local_graphsIndex As Integer
    Dim local_StructuralCodeIndex As Integer
    Dim local_SteelDesignCodeIndex As Integer
    Dim local_ConcreteDesignCodeIndex As Integer
    ''' <summary>
    ''' Load-combination choices for concrete and steel. The file keeps one value of each; it is
    ''' applied to every design section on read and taken from the current section on write.
    ''' </summary>
    Dim local_ConcCodeALL As Integer
    Dim local_ConcCodeULT As Integer
    Dim local_SteelCodeALL As Integer
    Dim local_SteelCodeULT As Integer
    ''' <summary>
    ''' SetDefaultValues does not touch this field, so a file without a location element leaves
    ''' whatever value it already held.
    ''' </summary>
    Dim local_ParatieFolder As String

    ''' <summary>
    ''' Rebuilds all settings from scratch: defaults first, then any values found in the file, then
    ''' AssignValuesToEnvironment pushes the result out. UpdateUnitsB is passed through and decides
    ''' whether unit systems are changed and project info reset; company, engineer and every other
    ''' setting are applied either way.
    ''' </summary>
    Public Sub ReadSettingsFromFile(ByVal UpdateUnitsB As Boolean)
        ' reset values to default
        SetDefaultValues()
        ' check if settings file exists, read it
        If System.IO.File.Exists(settingsPath) Then
            ' reads from default file
            Dim xmlDoc As New XmlDocument()
            ' A file that cannot be loaded is reported and the method carries on. The defaults
            ' already in the staging fields are then what gets applied.
            Try
                xmlDoc.Load(settingsPath)
            Catch ex As Exception
                MessageBox.Show("Error retrieving settings. Using default", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            ' Lookups only run when the document has content. Each one below is also guarded by
            ' its own Count check, so any element that is absent simply leaves its default.
            If xmlDoc.InnerXml <> "" Then
                Dim nodeElement As XmlElement

                ' 1) logo
                If xmlDoc.GetElementsByTagName("defaultLogo").Count > 0 Then
                    ' GetElementsByTagName searches the whole document, not just the group the
                    ' writer puts the element in, and only the first match is used. Tag names must
                    ' therefore stay unique across the file, while moving an element to another
                    ' group does not affect reading.
                    nodeElement = xmlDoc.GetElementsByTagName("defaultLogo")(0)
                    ' InnerText is used both to write and to read, so the value returns as the same
                    ' text it was stored with.
                    local_DefaultLogoFile = nodeElement.InnerText
                End If
                ' 2) company
                If xmlDoc.GetElementsByTagName("company").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("company")(0)
                    local_DefaultCompany = nodeElement.InnerText
                End If
                ' 3) engineer
                If xmlDoc.GetElementsByTagName("engineer").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("engineer")(0)
                    local_DefaultEngineer = nodeElement.InnerText
                End If

                ' 4) language
                If xmlDoc.GetElementsByTagName("language").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("language")(0)
                    Try
                        ' The element text is the number written by WriteSettingsToFile. Text that
                        ' is not a number falls back to 0, the same as the default.
                        local_LangNumber = Convert.ToInt32(nodeElement.InnerXml)
                    Catch ex As FormatException
                        local_LangNumber = 0
                    End Try
                End If

                ' 5) units
                If xmlDoc.GetElementsByTagName("units").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("units")(0)
                    Try
                        ' Non-numeric text falls back to 1, matching the SetDefaultValues value.
                        local_UnitSystem = Convert.ToInt32(nodeElement.InnerXml)
                    Catch ex As FormatException
                        local_UnitSystem = 1
                    End Try
                End If

                ' work folder
                If xmlDoc.GetElementsByTagName("work_folder").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("work_folder")(0)
                    ' Each attribute is optional and read on its own. One that is absent keeps the
                    ' value SetDefaultValues gave it.
                    If nodeElement.Attributes("enable") IsNot Nothing Then
                        ' Convert.ToBoolean accepts the True and False text that Boolean.ToString
                        ' writes, in any letter case.
                        local_UseWorkDirectory = Convert.ToBoolean(nodeElement.Attributes("enable").Value)
                    End If
                    If nodeElement.Attributes("location") IsNot Nothing Then
                        local_WorkDirectory = nodeElement.Attributes("location").Value
                    End If
                End If
                ' autosave
                If xmlDoc.GetElementsByTagName("autosave").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("autosave")(0)
                    If nodeElement.Attributes("enable") IsNot Nothing Then
                        local_Autosave = Convert.ToBoolean(nodeElement.Attributes("enable").Value)
                    End If
                    If nodeElement.Attributes("minutes") IsNot Nothing Then
                        ' Whole minutes, stored as an integer attribute; the default is 5.
                        local_AutoSaveTime = Convert.ToInt32(nodeElement.Attributes("minutes").Value)
                    End If
                End If


                ' Each font is rebuilt from the current one: size and bold start from the default
                ' font built by SetDefaultValues and are replaced only by the attributes present.
                If xmlDoc.GetElementsByTagName("small_font").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("small_font")(0)
                    Dim family As String = local_MyFontSmall.FontFamily.ToString
                    Dim size As Single = local_MyFontSmall.Size
                    Dim bold As Boolean = local_MyFontSmall.Bold
                    If nodeElement.Attributes("family") IsNot Nothing Then
                        family = nodeElement.Attributes("family").Value.ToString
                    End If
                    If nodeElement.Attributes("size") IsNot Nothing Then
                        ' The file always uses a point for decimals, so it is swapped for the
                        ' current culture's separator before CSng, which parses with that culture.
                        ' In a culture that writes 7,5, the stored 7.5 becomes 7,5 and parses back
                        ' to 7.5.
                        size = CSng(nodeElement.Attributes("size").Value.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))
                    End If
                    If nodeElement.Attributes("bold") IsNot Nothing Then
                        bold = Convert.ToBoolean(nodeElement.Attributes("bold").Value)
                    End If
                    ' Only Bold or Regular can come out, so any other style is not kept. A missing
                    ' bold attribute leaves the default's non-bold state, which is how
                    ' WriteSettingsToFile encodes a regular font.
                    If bold Then
                        local_MyFontSmall = New Font(family, size, FontStyle.Bold)
                    Else
                        local_MyFontSmall = New Font(family, size, FontStyle.Regular)
                    End If
                End If

                ' Same rules as the small font: current size and bold as fallbacks, point-decimal
                ' size, Bold or Regular style.
                If xmlDoc.GetElementsByTagName("medium_font").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("medium_font")(0)
                    Dim family As String = local_MyFontMedium.FontFamily.ToString
                    Dim size As Single = local_MyFontMedium.Size
                    Dim bold As Boolean = local_MyFontMedium.Bold
                    If nodeElement.Attributes("family") IsNot Nothing Then
                        family = nodeElement.Attributes("family").Value.ToString
                    End If
                    If nodeElement.Attributes("size") IsNot Nothing Then
                        size = CSng(nodeElement.Attributes("size").Value.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))
                    End If
                    If nodeElement.Attributes("bold") IsNot Nothing Then
                        bold = Convert.ToBoolean(nodeElement.Attributes("bold").Value)
                    End If
                    If bold Then
                        local_MyFontMedium = New Font(family, size, FontStyle.Bold)
                    Else
                        local_MyFontMedium = New Font(family, size, FontStyle.Regular)
                    End If
                End If

                ' Built the same way; the large font's default is 10 points, regular.
                If xmlDoc.GetElementsByTagName("large_font").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("large_font")(0)
                    Dim family As String = local_MyFontLarge.FontFamily.ToString
                    Dim size As Single = local_MyFontLarge.Size
                    Dim bold As Boolean = local_MyFontLarge.Bold
                    If nodeElement.Attributes("family") IsNot Nothing Then
                        family = nodeElement.Attributes("family").Value.ToString
                    End If
                    If nodeElement.Attributes("size") IsNot Nothing Then
                        size = CSng(nodeElement.Attributes("size").Value.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))
                    End If
                    If nodeElement.Attributes("bold") IsNot Nothing Then
                        bold = Convert.ToBoolean(nodeElement.Attributes("bold").Value)
                    End If
                    If bold Then
                        local_MyFontLarge = New Font(family, size, FontStyle.Bold)
                    Else
                        local_MyFontLarge = New Font(family, size, FontStyle.Regular)
                    End If
                End If

                ' 12) showAxes
                If xmlDoc.GetElementsByTagName("axis").Count > 0 Then
                    ' Each view option is a single checked attribute holding True or False. An
                    ' element without it keeps the default, which is True for all six options.
                    nodeElement = xmlDoc.GetElementsByTagName("axis")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        local_ShowAxes = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 16) Show_Soil_CF
                If xmlDoc.GetElementsByTagName("soil_info").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("soil_info")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        local_Show_Soil_CF = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 15) boring
                If xmlDoc.GetElementsByTagName("borings").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("borings")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        local_ShowBoringOnSide = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 14) Show_KpKaValues
                If xmlDoc.GetElementsByTagName("ka_kp").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("ka_kp")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        local_Show_KpKaValues = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 6) Show_Assumptions
                If xmlDoc.GetElementsByTagName("assumptions").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("assumptions")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        local_Show_Assumptions = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 7) Show_summary
                If xmlDoc.GetElementsByTagName("summary").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("summary")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        local_Show_AnalysisSummary = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 8) MOMENTS
                If xmlDoc.GetElementsByTagName("moments").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("moments")(0)
                    ' Stored code, not a drawing flag. AssignValuesToEnvironment decodes 0, 1 and
                    ' 2 into the fill and custom type of the moment slots.
                    local_momentDiagramsIndex = Convert.ToInt32(nodeElement.InnerXml)
                End If

                ' 9) PRESSURES
                If xmlDoc.GetElementsByTagName("pressures").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("pressures")(0)
                    ' Pressure code 0 to 3. Each code stands for one fill-and-arrow combination,
                    ' decoded in AssignValuesToEnvironment.
                    local_pressureDiagramsIndex = Convert.ToInt32(nodeElement.InnerXml)
                End If

                ' 9bis) GRAPH
                If xmlDoc.GetElementsByTagName("graphs").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("graphs")(0)
                    ' Graph code 0 to 4. Codes 1 to 4 each select a pair of stack types for every
                    ' design section, while 0 applies no pair of its own.
                    local_graphsIndex = Convert.ToInt32(nodeElement.InnerXml)
                End If

                ' 10) enable sidewall friction
                If xmlDoc.GetElementsByTagName("paratie_wall_friction").Count > 0 Then
                    ' This switch, paratie_slope_angles and eq_kp are not refreshed by
                    ' ReadValuesFromEnvironment. A save therefore writes back whatever the last
                    ' read, or SetDefaultValues, left in them.
                    nodeElement = xmlDoc.GetElementsByTagName("paratie_wall_friction")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        local_EnableWallFrictionAdjust = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 5b) enable slopeAngle changes for non-paraties
                If xmlDoc.GetElementsByTagName("paratie_slope_angles").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("paratie_slope_angles")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        local_EnableSlopeAngleAdjust = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 11) enable eq-Kp changes
                If xmlDoc.GetElementsByTagName("eq_kp").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("eq_kp")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        local_EnableEqKpChanges = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 12) enable Paratia Koyeri
                If xmlDoc.GetElementsByTagName("auto_ko").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("auto_ko")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        ' Unlike the switches above, this one is applied to every design section
                        ' in AssignValuesToEnvironment and read back from the current section on
                        ' save.
                        local_Auto_SoikKo_Paratie = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 12bis) size standard
                If xmlDoc.GetElementsByTagName("size_standard").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("size_standard")(0)
                    ' Copied to every design section's SizeStandard; the default is 1.
                    local_SizeStandard = Convert.ToInt32(nodeElement.InnerXml)
                End If

                ' 13) enable steel member database reading
                If xmlDoc.GetElementsByTagName("metric_steel_database").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("metric_steel_database")(0)
                    If nodeElement.Attributes("checked") IsNot Nothing Then
                        ' Read from the file but, like the friction switches, not refreshed from
                        ' the environment before a save.
                        local_ReadMetricSteelMemberDatabase = Convert.ToBoolean(nodeElement.Attributes("checked").Value)
                    End If
                End If

                ' 16) design codes 
                ' 16ter) enable design code mode: AUTO / CUSTOM
                If xmlDoc.GetElementsByTagName("code").Count > 0 Then
                    ' The code element has two independent optional attributes, enable and index,
                    ' with defaults False and 2. Neither is refreshed from the environment before
                    ' a save.
                    nodeElement = xmlDoc.GetElementsByTagName("code")(0)
                    If nodeElement.Attributes("enable") IsNot Nothing Then
                        local_UseCodeMode = Convert.ToBoolean(nodeElement.Attributes("enable").Value)
                    End If
                    If nodeElement.Attributes("index") IsNot Nothing Then
                        local_CodeModeIndex = Convert.ToInt32(nodeElement.Attributes("index").Value)
                    End If
                End If
                ' 16bis) structural code: USA / EU
                If xmlDoc.GetElementsByTagName("structural").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("structural")(0)
                    ' Kept only in the staging field between read and save; the default is 1.
                    local_StructuralCodeIndex = Convert.ToInt32(nodeElement.InnerXml)
                End If
                ' 16tris) steel design: USA / EU
                If xmlDoc.GetElementsByTagName("steel").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("steel")(0)
                    ' The steel and concrete indexes go to every design section's SteelCodeIndex
                    ' and ConcCodeIndex, and come back from the current section on save.
                    local_SteelDesignCodeIndex = Convert.ToInt32(nodeElement.InnerXml)
                End If
                ' 16bis) concrete design: USA / EU
                If xmlDoc.GetElementsByTagName("concrete").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("concrete")(0)
                    local_ConcreteDesignCodeIndex = Convert.ToInt32(nodeElement.InnerXml)
                End If

                ' 17) USA code steel load combos
                If xmlDoc.GetElementsByTagName("steelCodeALL").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("steelCodeALL")(0)
                    ' Steel defaults are 0 for ALL and 2 for ULT; concrete defaults are 0 for
                    ' both.
                    local_SteelCodeALL = Convert.ToInt32(nodeElement.InnerXml)
                End If
                If xmlDoc.GetElementsByTagName("steelCodeULT").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("steelCodeULT")(0)
                    local_SteelCodeULT = Convert.ToInt32(nodeElement.InnerXml)
                End If

                ' 17) USA code concrete load combos
                If xmlDoc.GetElementsByTagName("concCodeALL").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("concCodeALL")(0)
                    local_ConcCodeALL = Convert.ToInt32(nodeElement.InnerXml)
                End If
                If xmlDoc.GetElementsByTagName("concCodeULT").Count > 0 Then
                    nodeElement = xmlDoc.GetElementsByTagName("concCodeULT")(0)
                    local_ConcCodeULT = Convert.ToInt32(nodeElement.InnerXml)
                End If

                ' 18) paratie location
                ' paratieFolder
                If xmlDoc.GetElementsByTagName("location").Count > 0 Then
                    ' The only element named location is the one WriteSettingsToFile puts under
                    ' paratie. The location of work_folder is an attribute, and
                    ' GetElementsByTagName does not match it.
                    nodeElement = xmlDoc.GetElementsByTagName("location")(0)
                    local_ParatieFolder = nodeElement.InnerXml
                End If

            End If

        End If

        ' Runs on every path, including a missing or unreadable file, so the environment receives
        ' defaults even when no file was read.
        AssignValuesToEnvironment(UpdateUnitsB)
    End Sub

    ''' <summary>
    ''' Saves the current environment. ReadValuesFromEnvironment refreshes the staging fields first,
    ''' then a new document is built from them. Its element names must match the tag names
    ''' ReadSettingsFromFile looks for.
    ''' </summary>
    Public Sub WriteSettingsToFile()
        ReadValuesFromEnvironment()

        Dim settings As New XmlDocument()
        ' The declaration names UTF-8, which XmlDocument.Save uses as the file encoding.
        Dim pi As XmlNode = settings.CreateXmlDeclaration("1.0", "utf-8", Nothing)
        settings.AppendChild(pi)

        ' root settings node
        Dim rootNode As XmlElement = settings.CreateElement("settings")
        settings.AppendChild(rootNode)

        ' 1) general group
        Dim generalNode As XmlElement = settings.CreateElement("general")
        rootNode.AppendChild(generalNode)
        ' 1a) defaultLogo
        Dim defaultLogoNode As XmlElement = settings.CreateElement("defaultLogo")
        ' Stored as InnerText, matching the read in ReadSettingsFromFile.
        defaultLogoNode.InnerText = local_DefaultLogoFile
        generalNode.AppendChild(defaultLogoNode)

        ' 1b) company
        Dim companyNode As XmlElement = settings.CreateElement("company")
        companyNode.InnerText = local_DefaultCompany
        generalNode.AppendChild(companyNode)

        ' 1c) engineer
        Dim engineerNode As XmlElement = settings.CreateElement("engineer")
        engineerNode.InnerText = local_DefaultEngineer
        generalNode.AppendChild(engineerNode)

        ' 1d) language
        Dim langNode As XmlElement = settings.CreateElement("language")
        ' Numbers go in as element text and come back through Convert.ToInt32 of InnerXml.
        langNode.InnerXml = local_LangNumber.ToString
        generalNode.AppendChild(langNode)

        ' 1e) units
        Dim unitsNode As XmlElement = settings.CreateElement("units")
        unitsNode.InnerXml = local_UnitSystem.ToString
        generalNode.AppendChild(unitsNode)

        ' 1f) work folder
        Dim workdirNode As XmlElement = settings.CreateElement("work_folder")
        Dim workdirAttrib0 As XmlAttribute = settings.CreateAttribute("enable")
        ' Boolean.ToString gives True or False, the form Convert.ToBoolean reads back.
        workdirAttrib0.Value = local_UseWorkDirectory.ToString
        Dim workdirAttrib1 As XmlAttribute = settings.CreateAttribute("location")
        workdirAttrib1.Value = local_WorkDirectory
        workdirNode.Attributes.Append(workdirAttrib0)
        workdirNode.Attributes.Append(workdirAttrib1)
        generalNode.AppendChild(workdirNode)

        ' 1g) autosave
        Dim autosaveNode As XmlElement = settings.CreateElement("autosave")
        Dim autosaveAttrib0 As XmlAttribute = settings.CreateAttribute("enable")
        autosaveAttrib0.Value = local_Autosave.ToString
        Dim autosaveAttrib1 As XmlAttribute = settings.CreateAttribute("minutes")
        autosaveAttrib1.Value = local_AutoSaveTime.ToString
        autosaveNode.Attributes.Append(autosaveAttrib0)
        autosaveNode.Attributes.Append(autosaveAttrib1)
        generalNode.AppendChild(autosaveNode)

        ' 2) font group
        Dim fontsNode As XmlElement = settings.CreateElement("fonts")
        rootNode.AppendChild(fontsNode)
        ' 2a) small font
        Dim smallfont As XmlElement = settings.CreateElement("small_font")
        Dim family As XmlAttribute = settings.CreateAttribute("family")
        ' The family Name is written, a plain name that the Font constructor taking a family
        ' string accepts on read.
        family.Value = local_MyFontSmall.FontFamily.Name.ToString
        smallfont.Attributes.Append(family)
        Dim size As XmlAttribute = settings.CreateAttribute("size")
        ' Size is written with a point whatever the culture: in a culture showing 8,5 the stored
        ' text is 8.5. ReadSettingsFromFile does the reverse swap.
        size.Value = local_MyFontSmall.Size.ToString.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
        smallfont.Attributes.Append(size)
        ' The bold attribute exists only for bold fonts. Its absence reads back as regular because
        ' the default fonts are not bold.
        If local_MyFontSmall.Bold Then
            Dim bold As XmlAttribute = settings.CreateAttribute("bold")
            ' Assigning True to the String Value stores the text True, which Convert.ToBoolean
            ' accepts.
            bold.Value = True
            smallfont.Attributes.Append(bold)
        End If
        fontsNode.AppendChild(smallfont)
        ' 2b) medium font
        Dim mediumFont As XmlElement = settings.CreateElement("medium_font")
        family = settings.CreateAttribute("family")
        family.Value = local_MyFontMedium.FontFamily.Name.ToString
        mediumFont.Attributes.Append(family)
        size = settings.CreateAttribute("size")
        size.Value = local_MyFontMedium.Size.ToString.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
        mediumFont.Attributes.Append(size)
        If local_MyFontMedium.Bold Then
            Dim bold As XmlAttribute = settings.CreateAttribute("bold")
            bold.Value = True
            mediumFont.Attributes.Append(bold)
        End If
        fontsNode.AppendChild(mediumFont)
        ' 2c) large font
        Dim largeFont As XmlElement = settings.CreateElement("large_font")
        family = settings.CreateAttribute("family")
        family.Value = local_MyFontLarge.FontFamily.Name.ToString
        largeFont.Attributes.Append(family)
        size = settings.CreateAttribute("size")
        size.Value = local_MyFontLarge.Size.ToString.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
        largeFont.Attributes.Append(size)
        If local_MyFontLarge.Bold Then
            Dim bold As XmlAttribute = settings.CreateAttribute("bold")
            bold.Value = True
            largeFont.Attributes.Append(bold)
        End If
        fontsNode.AppendChild(largeFont)

        ' 3) view_options group
        Dim view_options As XmlElement = settings.CreateElement("view_options")
        rootNode.AppendChild(view_options)
        Dim axis As XmlElement
        Dim soil_info As XmlElement
        Dim boringsInfo As XmlElement
        Dim ka_kp As XmlElement
        Dim assumptions As XmlElement
        Dim summary As XmlElement
        ' A fresh checked attribute is created for each element below, since this variable is
        ' reused across them.
        Dim checked0 As XmlAttribute

        axis = settings.CreateElement("axis")
        checked0 = settings.CreateAttribute("checked")
        checked0.Value = local_ShowAxes.ToString
        axis.Attributes.Append(checked0)
        view_options.AppendChild(axis)
        soil_info = settings.CreateElement("soil_info")
        checked0 = settings.CreateAttribute("checked")
        checked0.Value = local_Show_Soil_CF.ToString
        soil_info.Attributes.Append(checked0)
        view_options.AppendChild(soil_info)
        boringsInfo = settings.CreateElement("borings")
        checked0 = settings.CreateAttribute("checked")
        checked0.Value = local_ShowBoringOnSide.ToString
        boringsInfo.Attributes.Append(checked0)
        view_options.AppendChild(boringsInfo)


        ka_kp = settings.CreateElement("ka_kp")
        checked0 = settings.CreateAttribute("checked")
        ' local_Show_KpKaValues is not refreshed by ReadValuesFromEnvironment, so this writes the
        ' value last loaded or defaulted.
        checked0.Value = local_Show_KpKaValues.ToString
        ka_kp.Attributes.Append(checked0)
        view_options.AppendChild(ka_kp)
        assumptions = settings.CreateElement("assumptions")
        checked0 = settings.CreateAttribute("checked")
        checked0.Value = local_Show_Assumptions.ToString
        assumptions.Attributes.Append(checked0)
        view_options.AppendChild(assumptions)
        summary = settings.CreateElement("summary")
        checked0 = settings.CreateAttribute("checked")
        checked0.Value = local_Show_AnalysisSummary.ToString
        summary.Attributes.Append(checked0)
        view_options.AppendChild(summary)

        ' 4) view_results
        Dim view_results As XmlElement = settings.CreateElement("view_results")
        rootNode.AppendChild(view_results)
        ' 4a) moments
        Dim momentsNode As XmlElement = settings.CreateElement("moments")
        ' The three view_results codes come from ReadValuesFromEnvironment, which encodes them
        ' from DrawResultsSettings and the current section's stack types.
        momentsNode.InnerXml = local_momentDiagramsIndex.ToString
        view_results.AppendChild(momentsNode)
        ' 4b) pressures
        Dim pressuresNode As XmlElement = settings.CreateElement("pressures")
        pressuresNode.InnerXml = local_pressureDiagramsIndex.ToString
        view_results.AppendChild(pressuresNode)
        ' 4c) graphs
        Dim graphsNode As XmlElement = settings.CreateElement("graphs")
        graphsNode.InnerXml = local_graphsIndex.ToString
        view_results.AppendChild(graphsNode)


        ' 5) soil_properties
        Dim soil_properties As XmlElement = settings.CreateElement("soil_properties")
        rootNode.AppendChild(soil_properties)

        ' 5a) enable wall friction when applying K0-Ka-Kp
        Dim paraties_delta As XmlElement = settings.CreateElement("paratie_wall_friction")
        Dim paraties_deltacheck As XmlAttribute = settings.CreateAttribute("checked")
        ' Like slope angles and eq_kp, this value is written straight from the staging field, as
        ' last loaded or defaulted.
        paraties_deltacheck.Value = local_EnableWallFrictionAdjust.ToString
        paraties_delta.Attributes.Append(paraties_deltacheck)
        soil_properties.AppendChild(paraties_delta)
        ' 5b) enable slopeAngle changes for non-paraties
        Dim paraties_slopeAngles As XmlElement = settings.CreateElement("paratie_slope_angles")
        Dim paraties_slopeAnglescheck As XmlAttribute = settings.CreateAttribute("checked")
        paraties_slopeAnglescheck.Value = local_EnableSlopeAngleAdjust.ToString
        paraties_slopeAngles.Attributes.Append(paraties_slopeAnglescheck)
        soil_properties.AppendChild(paraties_slopeAngles)

        ' 5c) enable eqpk group
        Dim eqpkNode As XmlElement = settings.CreateElement("eq_kp")
        Dim eqkpAttrib As XmlAttribute = settings.CreateAttribute("checked")
        eqkpAttrib.Value = local_EnableEqKpChanges.ToString
        eqpkNode.Attributes.Append(eqkpAttrib)
        soil_properties.AppendChild(eqpkNode)
        ' 5d) enable auto-Ko-Paratie
        Dim autoPKNode As XmlElement = settings.CreateElement("auto_ko")
        Dim autoPKAttrib As XmlAttribute = settings.CreateAttribute("checked")
        autoPKAttrib.Value = local_Auto_SoikKo_Paratie.ToString
        autoPKNode.Attributes.Append(autoPKAttrib)
        soil_properties.AppendChild(autoPKNode)
        ' 5e) size standard
        Dim sizeStNode As XmlElement = settings.CreateElement("size_standard")
        sizeStNode.InnerXml = local_SizeStandard.ToString
        soil_properties.AppendChild(sizeStNode)

        ' 6) enable steel member database reading
        Dim readMemberDB As XmlElement = settings.CreateElement("metric_steel_database")
        Dim readMemberDBAttrib As XmlAttribute = settings.CreateAttribute("checked")
        readMemberDBAttrib.Value = local_ReadMetricSteelMemberDatabase.ToString
        readMemberDB.Attributes.Append(readMemberDBAttrib)
        soil_properties.AppendChild(readMemberDB)

        ' 7) design
        Dim design As XmlElement = settings.CreateElement("design")
        rootNode.AppendChild(design)
        ' 7a) code options  
        Dim code As XmlElement = settings.CreateElement("code")
        Dim enableCodeAttrib As XmlAttribute = settings.CreateAttribute("enable")
        ' enable and index are two attributes of one code element, matched by the separate
        ' attribute checks in ReadSettingsFromFile.
        enableCodeAttrib.Value = local_UseCodeMode.ToString
        code.Attributes.Append(enableCodeAttrib)
        Dim codeIndex As XmlAttribute = settings.CreateAttribute("index")
        codeIndex.Value = local_CodeModeIndex.ToString
        code.Attributes.Append(codeIndex)
        design.AppendChild(code)
        ' 7b) structural
        Dim structuralNode As XmlElement = settings.CreateElement("structural")
        ' local_StructuralCodeIndex is not refreshed from the environment either; the saved value
        ' is the one last loaded or defaulted.
        structuralNode.InnerXml = local_StructuralCodeIndex.ToString
        design.AppendChild(structuralNode)
        ' 7c) steel
        Dim steelNode As XmlElement = settings.CreateElement("steel")
        steelNode.InnerXml = local_SteelDesignCodeIndex.ToString
        design.AppendChild(steelNode)
        ' 7d) concrete
        Dim concNode As XmlElement = settings.CreateElement("concrete")
        concNode.InnerXml = local_ConcreteDesignCodeIndex.ToString
        design.AppendChild(concNode)
        ' 7e) steel limits 
        Dim steelLimitsALL As XmlElement = settings.CreateElement("steelCodeALL")
        steelLimitsALL.InnerXml = local_SteelCodeALL.ToString
        design.AppendChild(steelLimitsALL)
        Dim steelLimitsULT As XmlElement = settings.CreateElement("steelCodeULT")
        steelLimitsULT.InnerXml = local_SteelCodeULT.ToString
        design.AppendChild(steelLimitsULT)
        ' 7f) concrete limits 
        Dim concLimitsALL As XmlElement = settings.CreateElement("concCodeALL")
        concLimitsALL.InnerXml = local_ConcCodeALL.ToString
        design.AppendChild(concLimitsALL)
        Dim concLimitsULT As XmlElement = settings.CreateElement("concCodeULT")
        concLimitsULT.InnerXml = local_ConcCodeULT.ToString
        design.AppendChild(concLimitsULT)

        'folders
        Dim folders As XmlElement = settings.CreateElement("paratie")
        rootNode.AppendChild(folders)
        ' 9c)paratieFolder
        Dim paratieFolder As XmlElement = settings.CreateElement("location")
        ' Written with InnerXml, the same property ReadSettingsFromFile uses for this element.
        paratieFolder.InnerXml = local_ParatieFolder
        folders.AppendChild(paratieFolder)


        ' A failed save is reported to the user. The previous file, if any, is whatever Save
        ' left behind.
        Try
            ' Save writes the whole document to settingsPath, replacing an existing file there. A
            ' missing TXTdata folder or no write access raises an exception here.
            settings.Save(settingsPath)
        Catch ex As Exception
            MessageBox.Show("Error saving settings.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Puts every staging field except local_ParatieFolder back to its built-in value.
    ''' ReadSettingsFromFile calls it before parsing, which is what makes each absent element or
    ''' attribute mean the default.
    ''' </summary>
    Private Sub SetDefaultValues()
        local_DefaultLogoFile = "logoDefault.jpg"
        local_DefaultCompany = " "
        local_DefaultEngineer = " "
        local_LangNumber = 0
        local_UnitSystem = 1
        local_Autosave = False
        local_AutoSaveTime = 5
        local_Auto_SoikKo_Paratie = True
        local_UseCodeMode = False
        local_CodeModeIndex = 2
        local_StackDiagramsTypeL = 0
        local_StackDiagramsTypeR = 0
        local_SizeStandard = 1
        local_Show_AnalysisSummary = True


        local_ShowAxes = True
        local_Show_KpKaValues = True
        local_Show_Soil_CF = True
        local_ShowBoringOnSide = True
        local_Show_Assumptions = True
        ' New Font objects are created on each reset, using the generic sans-serif family at 7, 8
        ' and 10 points.
        local_MyFontSmall = New Font(FontFamily.GenericSansSerif, 7, FontStyle.Regular)
        local_MyFontMedium = New Font(FontFamily.GenericSansSerif, 8, FontStyle.Regular)
        local_MyFontLarge = New Font(FontFamily.GenericSansSerif, 10, FontStyle.Regular)


        local_EnableWallFrictionAdjust = True
        local_EnableSlopeAngleAdjust = True
        local_EnableEqKpChanges = True
        local_ReadMetricSteelMemberDatabase = True
        local_UseWorkDirectory = True
        local_WorkDirectory = ""
        local_CustomType = 1
        local_FillSeries = True
        local_ShowArrows = True
        ' Codes 1, 1 and 1 decode to filled moments of type 2, pressures with arrows and no fill,
        ' and stack types -1 and 1.
        local_momentDiagramsIndex = 1
        local_pressureDiagramsIndex = 1
        local_graphsIndex = 1
        local_StructuralCodeIndex = 1
        local_SteelDesignCodeIndex = 0
        local_ConcreteDesignCodeIndex = 0
        local_SteelCodeALL = 0
        local_SteelCodeULT = 2
        local_ConcCodeALL = 0
        local_ConcCodeULT = 0
    End Sub

    ''' <summary>
    ''' Fills the staging fields from the live state before a save. Per-section values come only
    ''' from the design section at nDesignSection. The three diagram codes are encoded here from
    ''' DrawResultsSettings and that section's stack types.
    ''' </summary>
    Private Sub ReadValuesFromEnvironment()
        ' assign current enviroment variable values to local variables
        local_DefaultLogoFile = FRM_Reports.defaultLogoFile
        local_DefaultCompany = DefaultCompany
        local_DefaultEngineer = DefaultEngineer
        local_LangNumber = CurrentLanguage.id
        local_UnitSystem = GeneralInfo.UnitSystem
        local_Autosave = AutoSave
        local_AutoSaveTime = AutoSaveTime
        ' Only the current section is sampled, while AssignValuesToEnvironment writes the same
        ' value into every section.
        local_Auto_SoikKo_Paratie = Project3D.DesignSections(nDesignSection).Auto_SoikKo_Paratie
        local_StackDiagramsTypeL = Project3D.DesignSections(nDesignSection).StackDiagramsTypeL
        local_StackDiagramsTypeR = Project3D.DesignSections(nDesignSection).StackDiagramsTypeR
        local_SizeStandard = Project3D.DesignSections(nDesignSection).SizeStandard
        local_SteelCodeALL = Project3D.DesignSections(nDesignSection).MySupportSteelCodeALL
        local_SteelCodeULT = Project3D.DesignSections(nDesignSection).MySupportSteelCodeULT
        local_ConcCodeALL = Project3D.DesignSections(nDesignSection).MySupportConcCodeALL
        local_ConcCodeULT = Project3D.DesignSections(nDesignSection).MySupportConcCodeULT
        local_ConcreteDesignCodeIndex = Project3D.DesignSections(nDesignSection).ConcCodeIndex
        local_SteelDesignCodeIndex = Project3D.DesignSections(nDesignSection).SteelCodeIndex
        local_Show_AnalysisSummary = Show_AnalysisSummary

        local_ShowAxes = ShowAxes
        local_Show_Soil_CF = Show_Soil_CF
        local_ShowBoringOnSide = ShowBoringOnSide
        local_Show_Assumptions = Show_Assumptions
        ' The live font objects are taken as they are; the write path reads only their family
        ' name, size and bold state.
        local_MyFontSmall = MyFontSmall
        local_MyFontMedium = MyFontMedium
        local_MyFontLarge = MyFontLarge


        Dim index As Integer
        Dim FillSeries As Boolean
        Dim ShowArrows As Boolean

        ' MOMENT PATTERN

        Try
            index = 0
            ' local_CustomType keeps the raw type as well, outside the encoding.
            local_CustomType = DrawResultsSettings(8).CustomType
            ' Moment code from slot 8's CustomType: 0 gives 0, 2 gives 1, 3 gives 2, and any other
            ' type falls to 0. An exception leaves local_momentDiagramsIndex as it was.
            Select Case DrawResultsSettings(8).CustomType
                Case 0
                    index = 0
                Case 2
                    index = 1
                Case 3
                    index = 2
            End Select
            local_momentDiagramsIndex = index
        Catch ex As Exception

        End Try


        ' PRESSURE PATTERN
        index = 0
        ' Slot 0's flags are kept raw in the staging fields, then read again below to encode the
        ' pressure code.
        local_FillSeries = DrawResultsSettings(index).FillSeries
        local_ShowArrows = DrawResultsSettings(index).ShowArrows

        Try
            index = 0
            FillSeries = DrawResultsSettings(index).FillSeries
            ShowArrows = DrawResultsSettings(index).ShowArrows
        Catch ex As Exception

        End Try

        index = 0
        ' Pressure code from slot 0's flags: fill and arrows give 2, fill only gives 3, neither
        ' gives 0, arrows only gives 1. For example, FillSeries True with ShowArrows False stores
        ' 3, which AssignValuesToEnvironment turns back into the same pair.
        If FillSeries = True And ShowArrows = True Then
            index = 2
        ElseIf FillSeries = True And ShowArrows = False Then
            index = 3
        ElseIf FillSeries = False And ShowArrows = False Then
            index = 0
        ElseIf FillSeries = False And ShowArrows = True Then
            index = 1
        End If
        local_pressureDiagramsIndex = index

        ' GRAPH
        Dim inS As Integer = 0
        Dim stackDiagramsTypeL As Integer
        Dim stackDiagramsTypeR As Integer

        ' If the current section cannot be read, both stack types stay 0 and the code below comes
        ' out 4.
        Try
            stackDiagramsTypeL = Project3D.DesignSections(nDesignSection).StackDiagramsTypeL
            stackDiagramsTypeR = Project3D.DesignSections(nDesignSection).StackDiagramsTypeR
        Catch ex As Exception

        End Try
        ' Graph code from the pair (L, R): (-1, 1) gives 1, (-1, -1) gives 2, (1, 1) gives 3, (0,
        ' 0) gives 4. Any other pair gives 0, which AssignValuesToEnvironment does not apply to
        ' the sections.
        If stackDiagramsTypeL = -1 And stackDiagramsTypeR = 1 Then
            inS = 1
        ElseIf stackDiagramsTypeL = -1 And stackDiagramsTypeR = -1 Then
            inS = 2
        ElseIf stackDiagramsTypeL = 1 And stackDiagramsTypeR = 1 Then
            inS = 3
        ElseIf stackDiagramsTypeL = 0 And stackDiagramsTypeR = 0 Then
            inS = 4
        End If
        local_graphsIndex = inS

    End Sub

    ''' <summary>
    ''' Pushes the staging fields into the live state: globals, Project3D.GeneralInfo, both info
    ''' records of every design section, and the DrawResultsSettings slots. UpdateUnitsB guards
    ''' every unit-system change and ResetProjectInfo call; everything else is applied
    ''' unconditionally.
    ''' </summary>
    Private Sub AssignValuesToEnvironment(ByVal UpdateUnitsB As Boolean)
        ' environment info
        FRM_Reports.defaultLogoFile = local_DefaultLogoFile
        DefaultCompany = local_DefaultCompany
        DefaultEngineer = local_DefaultEngineer

        LangNumber = local_LangNumber
        ' LangNumber keeps the raw number, while CurrentLanguage is looked up from it through
        ' Lang.GetLanguageById.
        CurrentLanguage = Lang.GetLanguageById(local_LangNumber)

        ' unit system
        If UpdateUnitsB = True Then
            Project3D.GeneralInfo.UnitSystem = local_UnitSystem
        End If
        ' default company
        Project3D.GeneralInfo.Company = DefaultCompany
        ' default engineer
        Project3D.GeneralInfo.Engineer = DefaultEngineer

        If UpdateUnitsB = True Then
            ' ResetProjectInfo runs only when units are being updated, after the unit system has
            ' been set above.
            ResetProjectInfo(GeneralInfo, local_UnitSystem)
        End If
        AutoSave = local_Autosave
        AutoSaveTime = local_AutoSaveTime


        ' Every design section gets the same values, since the file holds no per-section settings.
        For nds As Integer = 0 To Project3D.DesignSections.GetUpperBound(0)
            Project3D.DesignSections(nds).ProjectInfo.Company = DefaultCompany
            Project3D.DesignSections(nds).ProjectInfo.Engineer = DefaultEngineer

            Project3D.DesignSections(nds).MyInfo.Company = DefaultCompany
            Project3D.DesignSections(nds).MyInfo.Engineer = DefaultEngineer

            If UpdateUnitsB = True Then
                ' Both ProjectInfo and MyInfo get the new unit system before ResetProjectInfo is
                ' called on each.
                Project3D.DesignSections(nds).ProjectInfo.UnitSystem = local_UnitSystem
                Project3D.DesignSections(nds).MyInfo.UnitSystem = local_UnitSystem
                ResetProjectInfo(Project3D.DesignSections(nds).ProjectInfo, local_UnitSystem)
                ResetProjectInfo(Project3D.DesignSections(nds).MyInfo, local_UnitSystem)
            End If
            Project3D.DesignSections(nds).Auto_SoikKo_Paratie = local_Auto_SoikKo_Paratie
            Project3D.DesignSections(nds).SizeStandard = local_SizeStandard
            ' These stack types are written again at the end of the method whenever the graph code
            ' is above 0. On the read path they are the defaults 0 and 0, so a code of 0 ends with
            ' 0 and 0.
            Project3D.DesignSections(nds).StackDiagramsTypeL = local_StackDiagramsTypeL
            Project3D.DesignSections(nds).StackDiagramsTypeR = local_StackDiagramsTypeR
            Project3D.DesignSections(nds).MySupportConcCodeALL = local_ConcCodeALL
            Project3D.DesignSections(nds).MySupportConcCodeULT = local_ConcCodeULT
            Project3D.DesignSections(nds).MySupportSteelCodeALL = local_SteelCodeALL
            Project3D.DesignSections(nds).MySupportSteelCodeULT = local_SteelCodeULT

            Project3D.DesignSections(nds).ConcCodeIndex = local_ConcreteDesignCodeIndex
            Project3D.DesignSections(nds).SteelCodeIndex = local_SteelDesignCodeIndex

        Next
        Show_AnalysisSummary = local_Show_AnalysisSummary

        ShowAxes = local_ShowAxes
        Show_Soil_CF = local_Show_Soil_CF
        ShowBoringOnSide = local_ShowBoringOnSide
        Show_Assumptions = local_Show_Assumptions
        MyFontSmall = local_MyFontSmall
        MyFontMedium = local_MyFontMedium
        MyFontLarge = local_MyFontLarge

        ' DRAW REPRESULTS
        ' MOMENT
        Dim index As Integer
        Dim moment As Integer
        Dim customType As Integer
        Dim FillSeries As Boolean
        Dim ShowArrows As Boolean

        ' The CustomType set here for slot 8 is replaced by the moment decoding a few steps below,
        ' unless that block throws first.
        index = local_CustomType
        DrawResultsSettings(8).CustomType = index

        Dim ii As Integer = 0
        ' Slot 0's raw flags are likewise replaced by the pressure decoding further down.
        DrawResultsSettings(ii).FillSeries = local_FillSeries
        DrawResultsSettings(ii).ShowArrows = local_ShowArrows

        index = local_momentDiagramsIndex
        Try
            ' Moment code to drawing: 0 gives type 0 without fill, 1 gives type 2 filled, 2 gives
            ' type 3 filled. Any other code matches no case and leaves moment at 0 and FillSeries
            ' False, the same as code 0. Slots 8 and 9 get identical settings apart from their
            ' colours.
            Select Case index
                Case 0
                    moment = 0
                    FillSeries = False
                Case 1
                    moment = 2
                    FillSeries = True
                Case 2
                    moment = 3
                    FillSeries = True
            End Select
            Dim i As Integer = 8
            DrawResultsSettings(i).FillSeries = FillSeries
            DrawResultsSettings(i).ShowArrows = False
            DrawResultsSettings(i).ArrowsPointOut = False
            DrawResultsSettings(i).CustomType = moment
            DrawResultsSettings(i).MyFillBrush = New System.Drawing.SolidBrush(System.Drawing.Color.LightGreen)
            ' FromArgb keeps the brush's red, green and blue and replaces only the alpha with
            ' ShowTransparentLevel, so every fill drawn with this brush shares one transparency.
            DrawResultsSettings(i).MyFillBrush.Color = Color.FromArgb(ShowTransparentLevel, DrawResultsSettings(i).MyFillBrush.Color.R, DrawResultsSettings(i).MyFillBrush.Color.G, DrawResultsSettings(i).MyFillBrush.Color.B)
            DrawResultsSettings(i).CustomType = moment

            ' Slot 9 mirrors slot 8, with a dark cyan fill.
            i = 9
            DrawResultsSettings(i).FillSeries = FillSeries
            DrawResultsSettings(i).ShowArrows = False
            DrawResultsSettings(i).ArrowsPointOut = False
            DrawResultsSettings(i).CustomType = moment
            DrawResultsSettings(i).MyFillBrush = New System.Drawing.SolidBrush(System.Drawing.Color.DarkCyan)
            DrawResultsSettings(i).MyFillBrush.Color = Color.FromArgb(ShowTransparentLevel, DrawResultsSettings(i).MyFillBrush.Color.R, DrawResultsSettings(i).MyFillBrush.Color.G, DrawResultsSettings(i).MyFillBrush.Color.B)
            DrawResultsSettings(i).CustomType = moment
        Catch ex As Exception

        End Try

        index = local_pressureDiagramsIndex
        ' Pressure code to flags: 0 gives neither, 1 arrows only, 2 both, 3 fill only, the inverse
        ' of the encoding in ReadValuesFromEnvironment. A code outside 0 to 3 matches no case, so
        ' FillSeries keeps what the moment decoding left and ShowArrows stays False.
        Select Case index
            Case 0
                FillSeries = False
                ShowArrows = False
            Case 1
                FillSeries = False
                ShowArrows = True
            Case 2
                FillSeries = True
                ShowArrows = True
            Case 3
                FillSeries = True
                ShowArrows = False
        End Select
        ' All six pressure slots share custom type 2 and the same flags; they differ only in fill
        ' colour.
        customType = 2

        ii = 0
        DrawResultsSettings(ii).FillSeries = FillSeries
        DrawResultsSettings(ii).ShowArrows = ShowArrows
        DrawResultsSettings(ii).MyFillBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Yellow)
        DrawResultsSettings(ii).MyFillBrush.Color = Color.FromArgb(ShowTransparentLevel, DrawResultsSettings(ii).MyFillBrush.Color.R, DrawResultsSettings(ii).MyFillBrush.Color.G, DrawResultsSettings(ii).MyFillBrush.Color.B)
        DrawResultsSettings(ii).CustomType = customType

        ii = 1
        DrawResultsSettings(ii).FillSeries = FillSeries
        DrawResultsSettings(ii).ShowArrows = ShowArrows
        DrawResultsSettings(ii).MyFillBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Brown)
        DrawResultsSettings(ii).MyFillBrush.Color = Color.FromArgb(ShowTransparentLevel, DrawResultsSettings(ii).MyFillBrush.Color.R, DrawResultsSettings(ii).MyFillBrush.Color.G, DrawResultsSettings(ii).MyFillBrush.Color.B)
        DrawResultsSettings(ii).CustomType = customType

        ii = 2
        DrawResultsSettings(ii).FillSeries = FillSeries
        DrawResultsSettings(ii).ShowArrows = ShowArrows
        DrawResultsSettings(ii).MyFillBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Olive)
        DrawResultsSettings(ii).MyFillBrush.Color = Color.FromArgb(ShowTransparentLevel, DrawResultsSettings(ii).MyFillBrush.Color.R, DrawResultsSettings(ii).MyFillBrush.Color.G, DrawResultsSettings(ii).MyFillBrush.Color.B)
        DrawResultsSettings(ii).CustomType = customType

        ii = 6
        DrawResultsSettings(ii).FillSeries = FillSeries
        DrawResultsSettings(ii).ShowArrows = ShowArrows
        DrawResultsSettings(ii).MyFillBrush = New System.Drawing.SolidBrush(System.Drawing.Color.LightBlue)
        DrawResultsSettings(ii).MyFillBrush.Color = Color.FromArgb(ShowTransparentLevel, DrawResultsSettings(ii).MyFillBrush.Color.R, DrawResultsSettings(ii).MyFillBrush.Color.G, DrawResultsSettings(ii).MyFillBrush.Color.B)
        DrawResultsSettings(ii).CustomType = customType

        ii = 7
        DrawResultsSettings(ii).FillSeries = FillSeries
        DrawResultsSettings(ii).ShowArrows = ShowArrows
        DrawResultsSettings(ii).MyFillBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Orange)
        DrawResultsSettings(ii).MyFillBrush.Color = Color.FromArgb(ShowTransparentLevel, DrawResultsSettings(ii).MyFillBrush.Color.R, DrawResultsSettings(ii).MyFillBrush.Color.G, DrawResultsSettings(ii).MyFillBrush.Color.B)
        DrawResultsSettings(ii).CustomType = customType

        ii = 23 ' OTHER TENSION
        DrawResultsSettings(ii).FillSeries = FillSeries
        DrawResultsSettings(ii).ShowArrows = ShowArrows
        DrawResultsSettings(ii).MyFillBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Silver)
        DrawResultsSettings(ii).MyFillBrush.Color = Color.FromArgb(ShowTransparentLevel, DrawResultsSettings(ii).MyFillBrush.Color.R, DrawResultsSettings(ii).MyFillBrush.Color.G, DrawResultsSettings(ii).MyFillBrush.Color.B)
        DrawResultsSettings(ii).CustomType = customType

        index = local_graphsIndex
        Dim stackDiagramsTypeL As Integer
        Dim stackDiagramsTypeR As Integer

        ' Graph code to stack types: 1 gives (-1, 1), 2 gives (-1, -1), 3 gives (1, 1), 4 gives
        ' (0, 0). This is the inverse of the encoding in ReadValuesFromEnvironment.
        Select Case index
            Case 1
                stackDiagramsTypeL = -1
                stackDiagramsTypeR = 1
            Case 2
                stackDiagramsTypeL = -1
                stackDiagramsTypeR = -1
            Case 3
                stackDiagramsTypeL = 1
                stackDiagramsTypeR = 1
            Case 4
                stackDiagramsTypeL = 0
                stackDiagramsTypeR = 0
        End Select


        Try
            ' Code 0 leaves the stack types that the design-section loop already wrote. A code
            ' above 4 passes this test with both locals still 0, so it writes 0 and 0.
            If index > 0 Then
                ' The chosen pair goes to every design section, matching the loop above.
                For i As Integer = 0 To Project3D.DesignSections.GetUpperBound(0)
                    Project3D.DesignSections(i).StackDiagramsTypeL = stackDiagramsTypeL
                    Project3D.DesignSections(i).StackDiagramsTypeR = stackDiagramsTypeR
                Next
            End If
        Catch ex As Exception

        End Try


    End Sub
End Module

' Stores the choices and parameters for how unsaturated conditions are handled, and builds short
' text labels from the two mode integers. The settings class sets defaults according to a
' unit-system number, scales its dimensional values in place, deep-copies itself, checks its own
' values, and writes and reads itself as XML. Loading from XML always finishes by re-running
' validation, so IsValid and ValidationErrors reflect the loaded values and not the stored flags.
' A second, small class pairs a stage number with a point list and offers a shared lookup of one
' entry by that number.
Imports System.Xml

Module MOD_UnsaturatedAnalysisSettings
    Public Class UnsaturatedAnalysisSettings
        'Settings controlling how unsaturated effects are calculated


        'Some fixed variables
        Public Const ANALYSIS_MODE_IGNORED As Integer = 0
        ''' <summary>
        ''' AnalysisMode holds one of these integers, and every Select Case in the class switches on
        ''' them; ReadFromXML stores the raw integer, so renumbering these would change the meaning
        ''' of saved files.
        ''' </summary>
        Public Const ANALYSIS_MODE_SWCC_HEIGHT As Integer = 1
        Public Const ANALYSIS_MODE_USER_DEFINED As Integer = 2


        ''' <summary>
        ''' SurfaceInfiltrationMode takes values 0 to 3 from this set; any other value falls to the
        ''' "Unknown" branch of GetSurfaceInfiltrationDescription and adds no text in
        ''' ReturnDecriptionLine.
        ''' </summary>
        Public Const SURFACE_INFILTRATION_RESIDUAL As Integer = 0
        Public Const SURFACE_INFILTRATION_USER_DEFINED As Integer = 1
        Public Const SURFACE_INFILTRATION_CLIMATE_BASED As Integer = 2
        Public Const SURFACE_INFILTRATION_MEASURED_DATA As Integer = 3


        'Class properties
        Public AnalysisMode As Integer                      'Analysis mode (ignored, SWCC height based, user defined)
        Public SurfaceInfiltrationMode As Integer           'Surface infiltration mode (residual, user defined, climate based, measured data)

        'Surface infiltration modes
        Public SurfaceSaturation As Double                  'Surface saturation (Sr) for user defined mode
        Public InfiltrationDepth As Double                  'Infiltration depth
        ''' <summary>
        ''' X is written and read as Elevation and Y as Saturation; the list object is created once
        ''' and afterwards only cleared and refilled, never replaced.
        ''' </summary>
        Public UserDefinedUnsatLine As List(Of PointF)      'User defined saturation distribution
        Public MaxSuctionCutoff As Double                   'Maximum suction cutoff for curtailing the SWCC

        'Seasonal variation (for climate-based modes)
        Public UseSeasonalVariation As Boolean              'Whether to apply seasonal variation
        Public SeasonalAmplitude As Double                  'Seasonal variation amplitude (±% of base saturation)
        Public SeasonalPhase As Double                      'Seasonal phase offset (days from start of year)
        Public AnnualPrecipitation As Double                'Annual precipitation for climate calculations
        Public EvapotranspirationRate As Double             'Annual ET rate
        Public DrySeason_SurfaceSat As Double               'Dry season surface saturation
        Public WetSeason_SurfaceSat As Double               'Wet season surface saturation

        'Documentation and validation
        Public AnalysisDescription As String                'Description of analysis approach
        Public DataSource As String                         'Source of field data (if applicable)
        Public LastModified As DateTime                     'Last modification date
        Public IsValid As Boolean                           'Validation status
        ''' <summary>
        ''' Filled by ValidateSettings with one message per failed check, and cleared at the start
        ''' of each validation run.
        ''' </summary>
        Public ValidationErrors As List(Of String)          'List of validation errors


        'Intialization for this class
        Public Sub New(Optional ByVal MyU As Integer = 2)
            AnalysisMode = ANALYSIS_MODE_IGNORED
            SurfaceInfiltrationMode = SURFACE_INFILTRATION_USER_DEFINED

            SurfaceSaturation = 0.4
            InfiltrationDepth = 1.0
            ' Both lists must exist before SetDefaults runs, because it calls Clear on them.
            UserDefinedUnsatLine = New List(Of PointF)
            MaxSuctionCutoff = 200.0

            UseSeasonalVariation = False
            SeasonalAmplitude = 0.1
            SeasonalPhase = 0.0
            AnnualPrecipitation = 1000.0
            EvapotranspirationRate = 500.0
            DrySeason_SurfaceSat = 0.2
            WetSeason_SurfaceSat = 0.7

            AnalysisDescription = ""
            DataSource = "User Input"
            LastModified = DateTime.Now
            IsValid = True
            ValidationErrors = New List(Of String)

            SetDefaults(MyU)
        End Sub

        ''' <summary>
        ''' Joins an analysis label and an infiltration label with ", ", for example SWCC height
        ''' with climate-based infiltration gives "SWCC, Climate". Ignored mode returns "Ignored" at
        ''' once, and an unknown mode adds nothing, so mode 5 with residual infiltration gives ",
        ''' Sr".
        ''' </summary>
        Public Function ReturnDecriptionLine() As String
            ReturnDecriptionLine = ""
            Dim L1 As String = ""

            Select Case AnalysisMode
                Case UnsaturatedAnalysisSettings.ANALYSIS_MODE_IGNORED
                    Return "Ignored"
                Case UnsaturatedAnalysisSettings.ANALYSIS_MODE_SWCC_HEIGHT
                    L1 += "SWCC"
                Case UnsaturatedAnalysisSettings.ANALYSIS_MODE_USER_DEFINED
                    L1 += "User SWCC"
            End Select

            L1 += ", "

            Select Case SurfaceInfiltrationMode
                Case UnsaturatedAnalysisSettings.SURFACE_INFILTRATION_RESIDUAL
                    L1 += "Sr"
                Case UnsaturatedAnalysisSettings.SURFACE_INFILTRATION_USER_DEFINED
                    L1 += "Infiltration"
                Case UnsaturatedAnalysisSettings.SURFACE_INFILTRATION_CLIMATE_BASED
                    L1 += "Climate"
                Case UnsaturatedAnalysisSettings.SURFACE_INFILTRATION_MEASURED_DATA
                    L1 += "Measured"
            End Select

            Return L1
        End Function

        'Sets conservative default values
        Public Sub SetDefaults(ByRef MyU As Integer)
            AnalysisMode = ANALYSIS_MODE_IGNORED
            SurfaceInfiltrationMode = SURFACE_INFILTRATION_RESIDUAL

            SurfaceSaturation = 0.4
            InfiltrationDepth = 1.0
            MaxSuctionCutoff = 100.0

            UseSeasonalVariation = False
            SeasonalAmplitude = 0.1
            SeasonalPhase = 0.0
            AnnualPrecipitation = 100.0
            EvapotranspirationRate = 50.0
            DrySeason_SurfaceSat = 0.2
            WetSeason_SurfaceSat = 0.7

            AnalysisDescription = "Default unsaturated analysis settings"
            DataSource = "User Input"
            LastModified = DateTime.Now
            IsValid = True

            'Clear any collections
            UserDefinedUnsatLine.Clear()
            ValidationErrors.Clear()

            'Adjust for the unit system
            If MyU = 1 Then
                MaxSuctionCutoff = 2
                AnnualPrecipitation = 36
                EvapotranspirationRate = 18
            ElseIf MyU > 2 Then
                'We'll convert to current units
                Dim Fs As Double = DetermineUnitConvertorStress(2, MyU)
                MaxSuctionCutoff *= Fs
            End If
        End Sub

        'Converts the settings with the given unit conversion
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            'We’ll just convert length, stress and unit weight as needed
            InfiltrationDepth *= U.L
            ' Scales the dimensional fields in place: depth by U.L, cutoff by U.S, and
            ' precipitation and ET by U.Dx. Saturations, amplitude, phase and the user line are
            ' left unchanged. Each call multiplies again, so calling it twice applies the factors
            ' twice.
            MaxSuctionCutoff *= U.S
            AnnualPrecipitation *= U.Dx
            EvapotranspirationRate *= U.Dx

            ' Depth is always rounded to 3 decimals, while the other values use the digit counts
            ' carried in U.rS and U.rDx.
            If DoRound Then
                InfiltrationDepth = Math.Round(InfiltrationDepth, 3)
                MaxSuctionCutoff = Math.Round(MaxSuctionCutoff, U.rS)
                AnnualPrecipitation = Math.Round(AnnualPrecipitation, U.rDx)
                EvapotranspirationRate = Math.Round(EvapotranspirationRate, U.rDx)
            End If
        End Sub

        Public Function Clone() As UnsaturatedAnalysisSettings
            ' The new object is built with unit system 2 and then has every field overwritten, so
            ' its constructor defaults never reach the result.
            Dim R As New UnsaturatedAnalysisSettings(2)

            'Copy all core properties
            R.AnalysisMode = Me.AnalysisMode
            R.SurfaceInfiltrationMode = Me.SurfaceInfiltrationMode

            R.SurfaceSaturation = Me.SurfaceSaturation
            R.InfiltrationDepth = Me.InfiltrationDepth
            R.MaxSuctionCutoff = Me.MaxSuctionCutoff

            'Copy seasonal variation properties
            R.UseSeasonalVariation = Me.UseSeasonalVariation
            R.SeasonalAmplitude = Me.SeasonalAmplitude
            R.SeasonalPhase = Me.SeasonalPhase
            R.AnnualPrecipitation = Me.AnnualPrecipitation
            R.EvapotranspirationRate = Me.EvapotranspirationRate
            R.DrySeason_SurfaceSat = Me.DrySeason_SurfaceSat
            R.WetSeason_SurfaceSat = Me.WetSeason_SurfaceSat

            'Copy description and validation properties
            R.AnalysisDescription = Me.AnalysisDescription
            R.DataSource = Me.DataSource
            R.LastModified = Me.LastModified
            R.IsValid = Me.IsValid

            'Clone the user defined line
            R.UserDefinedUnsatLine.Clear()
            ' Points and error strings are added one by one into the new object's own lists, so
            ' later edits to either list do not affect the other object.
            For Each pt As PointF In Me.UserDefinedUnsatLine
                R.UserDefinedUnsatLine.Add(New PointF(pt.X, pt.Y))
            Next

            'Clone validation errors
            R.ValidationErrors.Clear()
            For Each err As String In Me.ValidationErrors
                R.ValidationErrors.Add(err)
            Next

            Return (R)
        End Function

        'Validates the settings and returns True if all settings are valid
        Public Function ValidateSettings() As Boolean
            ' Starts from a clean state and runs every check without stopping at the first
            ' failure, so a saturation of 1.2 together with a depth of 0 yields two messages and
            ' IsValid = False.
            ValidationErrors.Clear()
            IsValid = True

            'Validate surface saturation
            If SurfaceSaturation < 0.0 Or SurfaceSaturation > 1.0 Then
                ValidationErrors.Add("Surface saturation must be between 0.0 and 1.0")
                IsValid = False
            End If

            'Validate infiltration depth
            If InfiltrationDepth <= 0.0 Then
                ValidationErrors.Add("Infiltration depth must be positive")
                IsValid = False
            End If

            'Validate MaxSuctionCutoff
            If MaxSuctionCutoff <= 0.0 Then
                ValidationErrors.Add("Maximum suction cutoff must be positive")
                IsValid = False
            End If

            'Validate seasonal parameters
            If UseSeasonalVariation Then
                ' Seasonal values are checked only when seasonal variation is on; with it off, an
                ' amplitude of 0.9 passes.
                If SeasonalAmplitude < 0.0 Or SeasonalAmplitude > 0.5 Then
                    ValidationErrors.Add("Seasonal amplitude should be between 0.0 and 0.5")
                    IsValid = False
                End If

                If SeasonalPhase < 0.0 Or SeasonalPhase > 365.0 Then
                    ValidationErrors.Add("Seasonal phase should be between 0 and 365 days")
                    IsValid = False
                End If
            End If

            'Validate user defined line
            If AnalysisMode = ANALYSIS_MODE_USER_DEFINED Then
                ' An empty or single-point line adds one message, and each point with Y outside 0
                ' to 1 adds its own, so three bad points give three more entries. These checks run
                ' only in user-defined mode.
                If UserDefinedUnsatLine.Count < 2 Then
                    ValidationErrors.Add("User-defined line requires at least 2 points")
                    IsValid = False
                End If

                For Each pt As PointF In UserDefinedUnsatLine
                    If pt.Y < 0.0 Or pt.Y > 1.0 Then
                        ValidationErrors.Add($"Saturation value {pt.Y} is outside valid range (0.0-1.0)")
                        IsValid = False
                    End If
                Next
            End If

            Return IsValid
        End Function

        'Returns a description of the current analysis mode
        Public Function GetAnalysisModeDescription() As String
            ' Case Else catches integers outside the defined constants, such as a value loaded
            ' unchanged from XML.
            Select Case AnalysisMode
                Case ANALYSIS_MODE_IGNORED
                    Return "Unsaturated effects ignored"
                Case ANALYSIS_MODE_SWCC_HEIGHT
                    Return "SWCC-based height extrapolation"
                Case ANALYSIS_MODE_USER_DEFINED
                    Return "User-defined unsaturated line"
                Case Else
                    Return "Unknown analysis mode"
            End Select
        End Function

        'Returns a description of the current surface infiltration mode
        Public Function GetSurfaceInfiltrationDescription() As String
            Select Case SurfaceInfiltrationMode
                Case SURFACE_INFILTRATION_RESIDUAL
                    Return "Use residual saturation at surface"
                Case SURFACE_INFILTRATION_USER_DEFINED
                    Return "User-defined surface saturation"
                Case SURFACE_INFILTRATION_CLIMATE_BASED
                    Return "Climate-based surface conditions"
                Case SURFACE_INFILTRATION_MEASURED_DATA
                    Return "Measured field data"
                Case Else
                    Return "Unknown surface infiltration mode"
            End Select
        End Function

        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute, and one child element per field.
        ''' Numbers and the date use ToString, which follows the current culture, and ReadFromXML
        ''' parses them back with CInt, CDbl and CDate. The Count and Index attributes are written
        ''' but never read back. The caller owns the writer, and this method closes only the
        ''' elements it opens.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, id As String, Optional ByRef GENNAME As String = "UnsaturatedAnalysisSettings")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", id)

            'Write core parameters
            w.WriteElementString("AnalysisMode", AnalysisMode.ToString)
            w.WriteElementString("SurfaceInfiltrationMode", SurfaceInfiltrationMode.ToString)
            w.WriteElementString("SurfaceSaturation", SurfaceSaturation.ToString)
            w.WriteElementString("InfiltrationDepth", InfiltrationDepth.ToString)
            w.WriteElementString("MaxSuctionCutoff", MaxSuctionCutoff.ToString)

            'Write seasonal variation parameters
            w.WriteElementString("UseSeasonalVariation", UseSeasonalVariation.ToString)
            w.WriteElementString("SeasonalAmplitude", SeasonalAmplitude.ToString)
            w.WriteElementString("SeasonalPhase", SeasonalPhase.ToString)
            w.WriteElementString("AnnualPrecipitation", AnnualPrecipitation.ToString)
            w.WriteElementString("EvapotranspirationRate", EvapotranspirationRate.ToString)
            w.WriteElementString("DrySeason_SurfaceSat", DrySeason_SurfaceSat.ToString)
            w.WriteElementString("WetSeason_SurfaceSat", WetSeason_SurfaceSat.ToString)

            'Write description and validation
            w.WriteElementString("AnalysisDescription", AnalysisDescription)
            w.WriteElementString("DataSource", DataSource)
            w.WriteElementString("LastModified", LastModified.ToString)
            w.WriteElementString("IsValid", IsValid.ToString)

            'Write user defined line data
            w.WriteStartElement("UserDefinedUnsatLine")
            w.WriteAttributeString("Count", UserDefinedUnsatLine.Count.ToString)
            ' Each point becomes a Point element whose Elevation holds X and whose Saturation
            ' holds Y, matching the names ReadFromXML looks for.
            For i As Integer = 0 To UserDefinedUnsatLine.Count - 1
                w.WriteStartElement("Point")
                w.WriteAttributeString("Index", i.ToString)
                w.WriteElementString("Elevation", UserDefinedUnsatLine(i).X.ToString)
                w.WriteElementString("Saturation", UserDefinedUnsatLine(i).Y.ToString)
                w.WriteEndElement()
            Next
            w.WriteEndElement()

            'Write validation errors
            w.WriteStartElement("ValidationErrors")
            w.WriteAttributeString("Count", ValidationErrors.Count.ToString)
            For i As Integer = 0 To ValidationErrors.Count - 1
                w.WriteStartElement("Error")
                w.WriteAttributeString("Index", i.ToString)
                w.WriteString(ValidationErrors(i))
                w.WriteEndElement()
            Next
            w.WriteEndElement()

            ' Closes the GENNAME element opened at the start, leaving the writer at the caller's
            ' level.
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the child nodes of a settings element and matches them by local name. Unknown
        ''' names are skipped, and any field whose element is missing keeps its current value. Text
        ''' that fails to convert makes CInt, CDbl, CBool or CDate throw, which leaves earlier
        ''' fields already updated.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wn As XmlNodeList)
            For Each node As XmlNode In wn

                Select Case node.LocalName
                    'ANALYSIS MODE SETTINGS
                    Case "AnalysisMode"
                        AnalysisMode = CInt(node.InnerText)
                    Case "SurfaceInfiltrationMode"
                        SurfaceInfiltrationMode = CInt(node.InnerText)

                    'SURFACE INFILTRATION VARIABLES
                    Case "SurfaceSaturation"
                        SurfaceSaturation = CDbl(node.InnerText)
                    Case "InfiltrationDepth"
                        InfiltrationDepth = CDbl(node.InnerText)
                    Case "MaxSuctionCutoff"
                        MaxSuctionCutoff = CDbl(node.InnerText)

                    'SEASONAL VARIATION
                    Case "UseSeasonalVariation"
                        UseSeasonalVariation = CBool(node.InnerText)
                    Case "SeasonalAmplitude"
                        SeasonalAmplitude = CDbl(node.InnerText)
                    Case "SeasonalPhase"
                        SeasonalPhase = CDbl(node.InnerText)
                    Case "AnnualPrecipitation"
                        AnnualPrecipitation = CDbl(node.InnerText)
                    Case "EvapotranspirationRate"
                        EvapotranspirationRate = CDbl(node.InnerText)
                    Case "DrySeason_SurfaceSat"
                        DrySeason_SurfaceSat = CDbl(node.InnerText)
                    Case "WetSeason_SurfaceSat"
                        WetSeason_SurfaceSat = CDbl(node.InnerText)

                    'DESCRIPTION AND VALIDATION
                    Case "AnalysisDescription"
                        AnalysisDescription = node.InnerText
                    Case "DataSource"
                        DataSource = node.InnerText
                    Case "LastModified"
                        LastModified = CDate(node.InnerText)
                    Case "IsValid"
                        IsValid = CBool(node.InnerText)

                    'USER DEFINED LINE DATA
                    Case "UserDefinedUnsatLine"
                        ' A Point lacking Elevation or Saturation gets 0 for that value, and both
                        ' values are narrowed from Double to Single when stored.
                        UserDefinedUnsatLine.Clear()
                        For Each subNode As XmlNode In node.ChildNodes
                            If subNode.LocalName = "Point" Then
                                Dim Elevation As Double = 0.0
                                Dim Saturation As Double = 0.0
                                For Each coordNode As XmlNode In subNode.ChildNodes
                                    Select Case coordNode.LocalName
                                        Case "Elevation"
                                            Elevation = CDbl(coordNode.InnerText)
                                        Case "Saturation"
                                            Saturation = CDbl(coordNode.InnerText)
                                    End Select
                                Next
                                UserDefinedUnsatLine.Add(New PointF(CSng(Elevation), CSng(Saturation)))
                            End If
                        Next

                    'VALIDATION ERRORS
                    Case "ValidationErrors"
                        ' These loaded messages and the loaded IsValid last only until
                        ' ValidateSettings runs after the loop, which clears them and recomputes
                        ' them.
                        ValidationErrors.Clear()
                        For Each subNode As XmlNode In node.ChildNodes
                            If subNode.LocalName = "Error" Then
                                ValidationErrors.Add(subNode.InnerText)
                            End If
                        Next
                End Select
            Next

            'Validate settings after loading
            ValidateSettings()
        End Sub
    End Class

    ''' <summary>
    ''' Links a stage number in MyN with a point list; the constructor creates the list, so SWCCline
    ''' is never Nothing on a new object.
    ''' </summary>
    Public Class UnsaturatedResults
        Public MyN As Integer

        Public SWCCline As List(Of PointF)

        Public Sub New()
            SWCCline = New List(Of PointF)
        End Sub

        'Return the result object from stage number
        Public Shared Function ReturnFromStageNumber(ByRef StageN As Integer, ByRef L As List(Of UnsaturatedResults)) As UnsaturatedResults
            ' Returns the first entry whose MyN equals StageN, so with duplicates the earliest one
            ' wins. A null list, an empty list or no match all return Nothing, and neither ByRef
            ' argument is modified.
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing

            For i As Integer = 0 To (L.Count - 1)
                If L(i).MyN = StageN Then Return L(i)
            Next

            Return Nothing
        End Function
    End Class
End Module

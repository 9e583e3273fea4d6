' The maker's SoilParametersGeneration as this program uses it (FRM_AI_CHAT, FRM_ForeCastingSettings,
' FRM_SoilProfilesCheck, FRM_ShowcaseSoilProfiles, FRM_SoilComparison, FRM_MapLocateNew): finds
' reference projects with soil profiles near the current project and writes the request that the
' AI chat sends. The reference projects come from an online soil-profile service; this build has
' no such service, so ProfileSource is a plain stand-in that answers "no estimate".
Imports System.Globalization
Imports Newtonsoft.Json

Namespace Global

    Public Class SoilParametersGeneration

        ''' <summary>1 compares soil descriptions only, 2 also compares strengths.</summary>
        Public similarityMode As Integer = 1
        Public ControlSuWithinToleranceValues As Boolean = False
        Public ToleranceForSuGoodData As Double = 0.33
        Public AllowOnlyExactPileType As Boolean = False
        Public LimitDistance As Boolean = False
        Public MaxDistanceKM As Double = 200
        ''' <summary>Certainty of the project's own soil data: 0 (0%) to 3 (75%).</summary>
        Public UserCert As Integer = 2
        ''' <summary>Pile type the reference projects must have when AllowOnlyExactPileType is set.</summary>
        Public PileType As String = "Helical"
        ''' <summary>Text about the reference projects used, shown in the chat after the request.</summary>
        Public FoundProjects As String = ""

        ''' <summary>Where reference projects come from (the online soil-profile service).</summary>
        Public Shared ProfileSource As ISoilProfileSource = New OfflineSoilProfileSource

        Public Interface ISoilProfileSource
            Function GetProjects() As List(Of ProjectInputForGpt)
            ReadOnly Property NoResultText As String
        End Interface

        ''' <summary>Stand-in for the online service: it holds no projects, so there is no estimate.</summary>
        Public Class OfflineSoilProfileSource
            Implements ISoilProfileSource
            Public Function GetProjects() As List(Of ProjectInputForGpt) Implements ISoilProfileSource.GetProjects
                Return New List(Of ProjectInputForGpt)
            End Function
            Public ReadOnly Property NoResultText As String = "no estimate: the online soil-profile service is not available in this build." Implements ISoilProfileSource.NoResultText
        End Class

        ''' <summary>Soil strength and stiffness values as texts (SI: kPa, degrees, kN/m3).</summary>
        Public Class SoilVariables
            Public E_soil As String
            Public SU As String
            Public Phi As String
            Public Cohesion As String
            Public Ko As String
            Public GammaTot As String
            Public MFactor As String

            ''' <summary>Scales E, Su and c by factor and tan(phi) by factor; unreadable values stay as they are.</summary>
            Public Sub AdjustStrengthParameters(ByVal factor As Double)
                E_soil = Scaled(E_soil, Function(v) v * factor)
                SU = Scaled(SU, Function(v) v * factor)
                Cohesion = Scaled(Cohesion, Function(v) v * factor)
                Phi = Scaled(Phi, Function(v) Math.Atan(Math.Tan(v * Math.PI / 180) * factor) * 180 / Math.PI)
            End Sub

            Private Shared Function Scaled(s As String, f As Func(Of Double, Double)) As String
                Dim v As Double
                If Double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, v) Then Return f(v).ToString("0.###", CultureInfo.InvariantCulture)
                Return s
            End Function
        End Class

        ''' <summary>One soil as the AI answers it (or as a reference project holds it).</summary>
        Public Class Soil_GPT_Out
            Public id As Integer
            Public Name As String
            Public Type As String
            Public Description As String
            Public FoundSoilMatch As Boolean
            Public FittedSoilRatio As String
            ''' <summary>Index into FRM_SoilProfilesCheck.SoilProfilesReturn, "-1" for none.</summary>
            Public ProjectUsed As String = "-1"
            Public Note As String
            Public SoilTrain_out As New SoilVariables
        End Class

        ''' <summary>A reference project with its soil profile.</summary>
        Public Class ProjectInputForGpt
            Public ID As String
            Public Name As String
            Public Country As String = ""
            Public State As String = ""
            Public City As String = ""
            Public Address As String = ""
            Public Latitude As Double = Double.NaN
            Public Longitude As Double = Double.NaN
            Public PileType As String = ""
            ''' <summary>Distance from the current project in km (Double.MaxValue when unknown).</summary>
            Public Distance As Double = Double.MaxValue
            ''' <summary>Share of the current soils matched by this profile, 0 to 1.</summary>
            Public Similarity As Double
            Public Soils As New List(Of Soil_GPT_Out)
        End Class

        ''' <summary>A project location shown as a map pin.</summary>
        Public Class MapExcavationPoints
            Public ID As String
            Public Name As String
            Public Latitude As Double = Double.NaN
            Public Longitude As Double = Double.NaN

            Public Function GetValidLatitude() As Double
                Return If(Latitude >= -90 AndAlso Latitude <= 90, Latitude, Double.NaN)
            End Function
            Public Function GetValidLongitude() As Double
                Return If(Longitude >= -180 AndAlso Longitude <= 180, Longitude, Double.NaN)
            End Function
            ''' <summary>The value of one static-map "markers" parameter: a red pin at the point.</summary>
            Public Function GetMarker() As String
                Return "color:red%7C" & Latitude.ToString("0.######", CultureInfo.InvariantCulture) & "," & Longitude.ToString("0.######", CultureInfo.InvariantCulture)
            End Function
            Public Function GetNameIdString() As String
                Return Name & " (" & ID & ")"
            End Function
        End Class

        ''' <summary>The locations of all reference projects of the soil-profile service.</summary>
        Public Shared Function GetAllLatLong() As List(Of MapExcavationPoints)
            Return ProfileSource.GetProjects().Select(Function(p) New MapExcavationPoints With {.ID = p.ID, .Name = p.Name, .Latitude = p.Latitude, .Longitude = p.Longitude}).ToList()
        End Function

        ''' <summary>
        ''' Builds the request for the AI: the current soils and the reference projects the user
        ''' ticks. Returns "no location data" when the project has no map reference, and "" (after
        ''' telling the user) when no reference project is found or none is ticked.
        ''' </summary>
        Public Function CreateMessage() As String
            Dim P3 = HelixPile.MOD_3D_Project.Project3D
            Dim lat = P3.MapRef.RefLatitude, lng = P3.MapRef.RefLongitude
            If Double.IsNaN(lat) OrElse Double.IsNaN(lng) OrElse (lat = 0 AndAlso lng = 0) Then Return "no location data"
            Dim current = CurrentSoils(P3)

            Dim found As New List(Of ProjectInputForGpt)
            For Each p In ProfileSource.GetProjects()
                If Not (Double.IsNaN(p.Latitude) OrElse Double.IsNaN(p.Longitude)) Then p.Distance = Math.Round(DistanceKm(lat, lng, p.Latitude, p.Longitude), 1)
                If LimitDistance AndAlso p.Distance > MaxDistanceKM Then Continue For
                If AllowOnlyExactPileType AndAlso Not String.Equals(p.PileType, PileType, StringComparison.OrdinalIgnoreCase) Then Continue For
                p.Similarity = Similarity(current, p.Soils)
                found.Add(p)
            Next
            If found.Count = 0 Then
                FoundProjects = "No reference projects: " & ProfileSource.NoResultText
                MsgBox(FoundProjects, MsgBoxStyle.Information, "AI soil estimate")
                Return ""
            End If
            found = found.OrderByDescending(Function(p) p.Similarity).ThenBy(Function(p) p.Distance).ToList()
            Dim frm As New HelixPile.FRM_SoilProfilesCheck(found)
            Dim used = HelixPile.FRM_SoilProfilesCheck.SoilProfilesReturn
            If Not frm.GetVals OrElse used.Count = 0 Then Return ""

            FoundProjects = "Reference projects: " & String.Join("; ", used.Select(Function(p) p.Name & " (" & p.City & ", " & p.Country & ")"))
            Dim request = New With {
                .Task = "For each current soil, estimate its parameters from the most similar soil of the reference projects.",
                .Answer = "A JSON array with one object per current soil, in the same order: id, name, Type, Description, FoundSoilMatch, " &
                          "FittedSoilRatio, ProjectUsed (index of the reference project, -1 if none), Note, and SoilTrain_out " &
                          "{E_soil, SU, Phi, Cohesion, Ko, GammaTot, MFactor} in SI units (kPa, degrees, kN/m3). " &
                          "If no reference soil fits, set FoundSoilMatch false and Note 'could not find a match'.",
                .CertaintyOfCurrentValues = (UserCert * 25) & "%",
                .CompareStrengths = (similarityMode = 2),
                .UnitSystemOfCurrentValues = P3.GeneralInfo.UnitSystem.ToString,
                .CurrentSoils = current,
                .ReferenceProjects = used.Select(Function(p, i) New With {.index = i, p.Name, p.Country, p.City, .DistanceKm = p.Distance, p.Soils})}
            Return JsonConvert.SerializeObject(request, Formatting.Indented)
        End Function

        ''' <summary>The soils of the current design section's boring, in layer order.</summary>
        Private Shared Function CurrentSoils(P3 As HelixPile.MOD_3D_Project.Project3D_Deep) As List(Of Soil_GPT_Out)
            Dim res As New List(Of Soil_GPT_Out)
            Try
                Dim B = P3.Borings(P3.DesignSections(HelixPile.ModMain.nDesignSection).BoringIndex)
                For j = 0 To B.MyLayers.Count - 1
                    Dim s = P3.Soils(B.MyLayers(j).LayerIndx)
                    Dim inv = Function(v As Double) v.ToString("0.###", CultureInfo.InvariantCulture)
                    res.Add(New Soil_GPT_Out With {.id = j, .Name = s.Name, .Type = s.GetSoilTypeDescription(s.SoilType), .Description = s.Description,
                        .SoilTrain_out = New SoilVariables With {.E_soil = inv(s.E), .SU = inv(s.Su), .Phi = inv(s.FR), .Cohesion = inv(s.c), .Ko = inv(s.KoNC), .GammaTot = inv(s.gt)}})
                Next
            Catch ex As ArgumentOutOfRangeException
            Catch ex As NullReferenceException
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Share of the current soils that have a reference soil of the same type; with
        ''' similarityMode 2 the unit weight must also be within 20% and phi within 5 degrees
        ''' (when both values are known).
        ''' </summary>
        Private Function Similarity(current As List(Of Soil_GPT_Out), reference As List(Of Soil_GPT_Out)) As Double
            If current.Count = 0 OrElse reference Is Nothing Then Return 0
            Dim num = Function(s As String) As Double
                          Dim v As Double
                          Return If(Double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, v), v, Double.NaN)
                      End Function
            Dim near = Function(a As Double, b As Double, tol As Double) Double.IsNaN(a) OrElse Double.IsNaN(b) OrElse Math.Abs(a - b) <= tol
            Dim hits = current.Where(Function(c) reference.Any(Function(r) String.Equals(r.Type, c.Type, StringComparison.OrdinalIgnoreCase) AndAlso
                (similarityMode <> 2 OrElse (near(num(c.SoilTrain_out.GammaTot), num(r.SoilTrain_out.GammaTot), 0.2 * Math.Abs(num(c.SoilTrain_out.GammaTot))) AndAlso
                                             near(num(c.SoilTrain_out.Phi), num(r.SoilTrain_out.Phi), 5))))).Count()
            Return Math.Round(hits / current.Count, 2)
        End Function

        ''' <summary>Great-circle distance in km (haversine, mean earth radius 6371 km).</summary>
        Private Shared Function DistanceKm(lat1 As Double, lng1 As Double, lat2 As Double, lng2 As Double) As Double
            Dim r = Math.PI / 180
            Dim a = Math.Sin((lat2 - lat1) * r / 2) ^ 2 + Math.Cos(lat1 * r) * Math.Cos(lat2 * r) * Math.Sin((lng2 - lng1) * r / 2) ^ 2
            Return 2 * 6371 * Math.Asin(Math.Min(1, Math.Sqrt(a)))
        End Function

    End Class

End Namespace

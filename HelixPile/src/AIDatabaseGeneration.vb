' Flattens a nested pile-project JSON document into a JSON array with one record per usable pile,
' combining the project's location metadata with pile geometry, load and soil data for a
' downstream ML pipeline. TransformAll parses the text and hands the object to TransformObject,
' which walks design sections and their piles. For each pile it derives length, cross-section and
' water level through PileLengthFromSections and OuterPerimeterAndArea, then gathers per-layer
' columns with SampleSoilSeries2 and SPT points with SptRecordsToSeries. The coercion helpers
' ToNum, ToDbl, ToStr, ToBool and ToInt turn missing, null or mistyped tokens into fixed defaults,
' so most absent fields give default values instead of exceptions. No mutable state is shared; the
' module holds only the water unit-weight constant, which the stress integration in
' EffectiveVerticalStressAtElev uses.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Module AIDatabaseGeneration

    ' ============================================================
    '  AIDatabaseGeneration  —  Flat-DB converter
    '
    '  Converts a single nested-JSON pile project into a flat JSON
    '  array consumable by the Python ML pipeline.
    '
    '  DB schema per record:
    '  {
    '    "Country", "State", "City", "Address", "Latitude", "Longitude",
    '    "globals": {
    '        "L", "EA", "A_toe", "Max_Load", "P_shaft", "Deq",
    '        "L_over_D", "installation_method",
    '        "tip_plugged", "ground_elevation", "water_elevation"
    '    },
    '    "Soilprofiles": {
    '        "SPT_Records": [ { "z_over_L", "N", "N60" }, ... ],
    '        "name": [...], "top_elev": [...],
    '        "description": [...], "soil_type_name": [...],
    '        "phi": [...],  "su": [...],  "cohesion": [...],
    '        "gamma_tot": [...],  "E_soil": [...],
    '        "OCR": [...],  "Ko": [...],  "m_factor": [...],
    '        "sigma_v_eff_mid": [...],
    '        "rock_type": [...],  "rock_type_name": [...],
    '        "rock_quality": [...],  "rqd": [...],
    '        "tieback_bond": [...],  "soil_nail_bond": [...],
    '        "concrete_wall_bond": [...],
    '        "unconfined_compressive_strength": [...]
    '    },
    '    "id" (when present)
    '  }
    ' =============================================================================================================================

    Private Const GAMMA_W As Double = 9.81   ' kN/m³

#Region "Public Entry Points"

    ' ================================================================================================================
    ' Returns a JSON string.
    '   singleVal = -1  → returns the whole array (warning - long response werr!!!!)
    '   singleVal >= 0  → returns the JSON string of row singleVal only
    '   (if there are no rows, returns Nothing)

    Public Function TransformAll(jsonText As String, Optional singleVal As Integer = -1) As String

        ' The whole project is always transformed first, even when only one row is requested.
        ' singleVal must be below the row count because it indexes the array directly, and any
        ' value below -1 behaves like -1 and returns the full array.
        Dim flatArray As JArray = TransformObject(JObject.Parse(jsonText))
        If flatArray.Count > 0 Then
            If singleVal > -1 Then
                Dim Country As String = flatArray(singleVal)("Country").ToString
                Dim State As String = flatArray(singleVal)("State").ToString
                Dim City As String = flatArray(singleVal)("City").ToString
                Dim Latitude As String = flatArray(singleVal)("Latitude").ToString
                Dim Longitude As String = flatArray(singleVal)("Longitude").ToString
                Dim Address As String = flatArray(singleVal)("Address").ToString
            End If

            If singleVal > -1 Then
                ' Formatting.None gives compact single-line JSON for either a single row or the
                ' whole array.
                Return flatArray(singleVal).ToString(Newtonsoft.Json.Formatting.None)
            Else
                ' Full array fallback
                Return flatArray.ToString(Newtonsoft.Json.Formatting.None)
            End If
        Else
            ' An empty result is reported as Nothing rather than "[]". This happens when there is
            ' no metadata, no design sections, or every pile was skipped.
            Return Nothing
        End If

    End Function

    ' Core transformer – nested project JObject → flat JArray of records
    Public Function TransformObject(inputObj As JObject) As JArray

        ' Every early return hands back this empty array, so TransformAll can always test Count
        ' instead of checking for Nothing.
        Dim result As New JArray()

        ' Records are built only when project_metadata is a JSON object; any other shape ends the
        ' transform with no rows.
        Dim meta As JObject = TryCast(inputObj("project_metadata"), JObject)
        If meta Is Nothing Then Return result

        ' Looks up "Id" exactly, then under any casing, then "id". The first match becomes the id
        ' of every record produced from this project.
        Dim pId = PropCI(inputObj, "Id", "id")
        ' Using Project MetaData (checked out from this version on)
        Dim sections = TryCast(meta("design_sections"), JArray)
        ' Latitude and longitude go through CDbl directly rather than ToNum, so they get no
        ' default value; the same pair is written into every record.
        Dim lat As Double = CDbl(meta("latitude"))
        Dim lon As Double = CDbl(meta("longitude"))

        Dim country As String = CStr(meta("country"))
        Dim state As String = CStr(meta("state"))
        Dim city As String = CStr(meta("city"))
        Dim Address As String = CStr(meta("address"))

        If sections Is Nothing Then Return result

        ' OfType skips nulls and non-object entries in both the sections and piles arrays, so
        ' malformed entries are passed over without error.
        For Each sectionObj As JObject In sections.OfType(Of JObject)()
            Dim Piles = TryCast(sectionObj("piles"), JArray)
            If Piles Is Nothing Then Continue For

            For Each pileObj As JObject In Piles.OfType(Of JObject)()
                ' A pile without pile_configuration gets an empty sections array through the
                ' null-conditional lookup and is then skipped by the check below.
                Dim pileConf = TryCast(pileObj("pile_configuration"), JObject)
                Dim secArray = If(TryCast(pileConf?("sections"), JArray), New JArray())
                Dim stgArray = If(TryCast(pileObj("stages"), JArray), New JArray())
                Dim soilProfile = If(TryCast(pileObj("soil_profile"), JArray), New JArray())

                ' A pile needs at least one configured section and one soil layer, because length,
                ' geometry and the soil columns all come from them; otherwise no record is emitted
                ' for it.
                If secArray.Count = 0 OrElse soilProfile.Count = 0 Then Continue For

                ' Only the first stage supplies ground level, groundwater, section dimensions and
                ' maximum load. A missing stages array gives an empty object, so the lookups below
                ' fall back to their defaults.
                Dim globalStage As JObject = If(stgArray.Count > 0, TryCast(stgArray(0), JObject), New JObject())

                ' ── Geometry ─────────────────────────────────────────────────────────────
                Dim groundEl As Double = ToNum(If(globalStage("Ground_elevation"), pileConf?("coordinates")?("z")))
                ' groundEl takes the first stage's Ground_elevation and falls back to
                ' coordinates.z only when that key is absent. A key present with JSON null is
                ' still chosen, and ToNum turns it into 0.
                Dim pileElevation As Double = groundEl ' SPT reference is at ground level; if we have a coordinate Z, use it.
                ' A missing or non-numeric coordinates.z makes CDbl throw; the exception is
                ' swallowed and pileElevation stays equal to groundEl. CDbl parses the text with
                ' the current culture, unlike ToNum.
                Try
                    pileElevation = CDbl(pileConf("coordinates")("z").ToString)
                Catch ex As Exception

                End Try

                ' With no groundwater elevation, water is placed 1e9 above ground. The
                ' depth-to-water below then clamps to zero, so the record reports a
                ' water_elevation of 0.
                Dim waterEl As Double = ToNum(globalStage?("groundwater")?("elevation"), groundEl + 1.0E9)

                Dim L As Double = PileLengthFromSections(secArray)

                ' EA – taken from the first section
                Dim EA As Double = ToNum(secArray(0)?("structural_properties")?("EA"))

                ' ── Global section geometry (from Global_stage, NOT per-section) ────────
                Dim stageSecDims As String = ToStr(globalStage?("pile_analysis_assumptions")?("general")?("Section Dimensions"))
                ' If parsing fails, all four geometry values reset to zero and the record is still
                ' written. Examples are an unreadable rectangle description or a circular pile
                ' without a parsable outer diameter. The first section together with the first
                ' stage's dimension text decides the cross-section for the whole pile.
                Dim perimeter As Double, areaToe As Double, Deq As Double, coreArea As Double
                Try
                    Dim gs = OuterPerimeterAndArea(TryCast(secArray(0), JObject), stageSecDims)
                    perimeter = gs.Item1
                    areaToe = gs.Item2
                    Deq = gs.Item3
                    coreArea = gs.Item4
                Catch
                    perimeter = 0.0 : areaToe = 0.0 : Deq = 0.0 : coreArea = 0.0
                End Try

                ' ── From stage results / pile_configuration ──────────────────────────────
                Dim maxLoad As Double = ToNum(If(globalStage("settlement_results")?("statistics")?("max_load"), CType(0.0, JToken)), 0)
                ' Example: L = 20 m with Deq = 0.8 m gives 25. A failed geometry parse leaves Deq
                ' at 0, and the ratio is then 0 instead of a division by zero.
                Dim L_over_D As Double = If(Deq > 0, L / Deq, 0.0)
                ' Missing plugging info counts as not plugged. Example for the tip area below:
                ' dout 110 cm and din 90 cm give a gross area of 0.9503 m² and a core of 0.6362
                ' m². An unplugged tip keeps 0.3142 m², while a plugged one keeps the full 0.9503
                ' m².
                Dim tipPlugged As Boolean = ToBool(pileConf?("installation_details")?("pile_tip_is_plugged"))
                ' The plugged branch yields areaToe. The unplugged branch deducts the hollow core
                ' (none for a rectangular pile) and clamps the result at zero.
                Dim AreaTip As Double = If(tipPlugged, areaToe, Math.Max(areaToe - coreArea, 0.0))

                ' The method is copied as text and is empty when absent, so the record always
                ' carries a string here.
                Dim installationMethod As String = ToStr(pileConf?("installation_method"))

                ' ── Depth / water level ──────────────────────────────────────────────────
                Dim length_soil_profile As Double = Math.Max(0.0, groundEl - waterEl)
                ' The record's ground_elevation is fixed at 0 rather than taken from groundEl;
                ' only the water depth below carries site-level level information.
                Dim ground_elevation As Double = 0.0

                ' Water depth below ground as a percentage of pile length. Example: ground 10 m,
                ' water 4 m and L 20 m give a 6 m depth, i.e. 30. Water at or above ground gives
                ' 0, and so does a zero pile length.
                Dim water_elevation As Double = If(L > 0, (length_soil_profile / L) * 100.0, 0.0)

                ' ── Soil columns ─────────────────────────────────────────────────────────
                Dim soilSeries = SampleSoilSeries2(soilProfile, groundEl, waterEl, L, pileElevation)

                ' ── SPT records ──────────────────────────────────────────────────────────
                Dim sptSeries = SptRecordsToSeries(TryCast(pileObj("spt_record"), JObject), L)

                ' ── Assemble globals ──────────────────────────────────────────────────────
                Dim globalsObj As New JObject From {
                    {"L", L},
                    {"EA", EA},
                    {"A_toe", AreaTip},
                    {"Max_Load", maxLoad},
                    {"P_shaft", perimeter},
                    {"Deq", Deq},
                    {"L_over_D", L_over_D},
                    {"installation_method", installationMethod},
                    {"tip_plugged", tipPlugged},
                    {"ground_elevation", ground_elevation},
                    {"water_elevation", water_elevation}
                }

                ' ── Assemble soil profile ────────────────────────────────────────────────
                Dim soilProfObj As New JObject(soilSeries)
                ' New JObject(soilSeries) copies the columns into a fresh object, and the SPT list
                ' is added beside them under SPT_Records to match the record schema.
                soilProfObj("SPT_Records") = sptSeries

                ' ── Compose record ────────────────────────────────────────────────────────
                Dim dbRecord As New JObject From {
                        {"Country", country},
                        {"State", state},
                        {"City", city},
                        {"Address", Address},
                        {"Latitude", lat},
                        {"Longitude", lon},
                        {"globals", globalsObj},
                        {"Soilprofiles", soilProfObj}
                    }

                ' Attach project id when present
                If pId IsNot Nothing Then dbRecord("id") = pId

                ' Records are added in section order, then pile order, one for each pile that
                ' passed the section and soil checks.
                result.Add(dbRecord)

            Next
        Next

        Return result

    End Function

#End Region

#Region "Geometry Helpers"

    ''' <summary>
    ''' Null and JSON-null tokens become an empty string. Other tokens use Newtonsoft's ToString, so
    ''' a string value comes back unquoted and an object comes back as JSON text.
    ''' </summary>
    Private Function ToStr(token As JToken) As String
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return String.Empty
        Return token.ToString()
    End Function

    ''' <summary>
    ''' Recognises true/1/yes and false/0/no in any case and with surrounding spaces. Anything else,
    ''' including numbers such as 2, returns def.
    ''' </summary>
    Private Function ToBool(token As JToken, Optional def As Boolean = False) As Boolean
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return def
        Dim s = token.ToString().Trim().ToLowerInvariant()
        If s = "true" OrElse s = "1" OrElse s = "yes" Then Return True
        If s = "false" OrElse s = "0" OrElse s = "no" Then Return False
        Dim b As Boolean
        If Boolean.TryParse(s, b) Then Return b
        Return def
    End Function

    ''' <summary>
    ''' Unlike ToNum, this works from the token's text with an invariant-culture float parse. A
    ''' boolean token therefore returns def rather than 1 or 0, and so does blank text.
    ''' </summary>
    Private Function ToDbl(token As JToken, Optional def As Double = 0.0) As Double
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return def
        Dim s = token.ToString().Trim()
        If s = "" Then Return def
        Dim d As Double
        If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
        Return def
    End Function

    ''' <summary>
    ''' Dimension strings are given in centimetres; for example, 80 becomes 0.8 m.
    ''' </summary>
    Private Function CmToM(cm As Double) As Double
        Return cm / 100.0
    End Function

    ''' <summary>
    ''' Expects "rectangular WxH" in centimetres: "Rectangular 40 x 60" becomes (0.4, 0.6). A unit
    ''' suffix makes Double.Parse throw, and a missing x makes the second index throw.
    ''' TransformObject catches either failure and turns it into zero geometry.
    ''' </summary>
    Private Function ParseRectDims(shapeDesc As String) As (Double, Double)
        Dim parts = shapeDesc.ToLowerInvariant().Replace("rectangular", "").Replace(" ", "").Split("x"c)
        Return (CmToM(Double.Parse(parts(0), CultureInfo.InvariantCulture)), CmToM(Double.Parse(parts(1), CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' Parses circular pile dimensions from a Shape_description string.
    ''' Supports both formats:
    '''   Stage format:   "dimensions: D=80cm"
    '''   JSON section format: "circular pile with [dout=110cm, din=0] section"
    ''' </summary>
    Private Function ParseCircDims(sectionDims As String) As (Double, Double)
        ' Returns (outer diameter, value of din=) in metres; OuterPerimeterAndArea uses the second
        ' item as the inner diameter. Blank input yields (0, 0), which the caller turns into an
        ' exception for circular piles.
        If String.IsNullOrWhiteSpace(sectionDims) Then Return (0.0, 0.0)

        ' Clean up the string - remove spaces and convert to lowercase for easier parsing
        Dim cleaned = sectionDims.Replace(" ", "").ToLowerInvariant()

        ' Initialize result variables
        Dim diameter As Double = 0.0
        Dim thickness As Double = 0.0

        ' Handle pipe format: "circular pile with [dout=110cm, din=0] section"
        If cleaned.Contains("dout=") Then
            ' Example: "circular pile with [dout=110cm, din=0] section" is cleaned to
            ' "circularpilewith[dout=110cm,din=0]section" and split at the comma, giving 1.1 m and
            ' 0 m. A failed TryParse leaves the value at 0.
            Dim pipeParts = cleaned.Split(","c)
            For Each part In pipeParts
                If part.Contains("dout=") Then
                    If Double.TryParse(part.Substring(part.IndexOf("dout=") + 5).Split("]"c)(0).Replace("cm", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, diameter) Then
                        diameter = diameter / 100.0
                    End If
                ElseIf part.Contains("din=") Then
                    If Double.TryParse(part.Substring(part.IndexOf("din=") + 4).Split("]"c)(0).Replace("cm", ""), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, thickness) Then
                        thickness = thickness / 100.0
                    End If
                End If
            Next

            Return (diameter, thickness)

        ElseIf cleaned.Contains("d=") Then
            ' Handle stage format: "circular pile with d=80cm"
            Dim dIndex = cleaned.IndexOf("d=")
            ' This branch runs only when no dout= is present. "dimensions: D=80cm" becomes
            ' "dimensions:d=80cm", the text after d= is cut at "cm", and 80 gives 0.8 m. Trailing
            ' text without a "cm" suffix makes the parse fail and leaves 0.
            If dIndex >= 0 Then
                Dim valueStr = cleaned.Substring(dIndex + 2)
                If valueStr.Contains("cm") Then
                    valueStr = valueStr.Substring(0, valueStr.IndexOf("cm"))
                End If

                Dim diameterValue As Double
                If Double.TryParse(valueStr, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, diameterValue) Then
                    diameter = diameterValue / 100.0
                End If

                thickness = 0.0 ' No wall thickness in d= format
            End If

            Return (diameter, thickness)

        End If

        ' Strings with neither form fall through with (0, 0).
        Return (diameter, thickness)

    End Function
    ' ─────────────────────────────────────────────────────────────────────────────
    '  PileLengthFromSections
    ' ─────────────────────────────────────────────────────────────────────────────
    Private Function PileLengthFromSections(sections As JArray) As Double

        ' A depth-based length wins: sections ending at depth_to 8 and 15 give 15. Only when no
        ' section has a readable depth_to are the length fields summed, e.g. 8 + 7 = 15. NaN marks
        ' a missing or unparsable depth so that it can be filtered out.
        Dim maxDepth = sections.OfType(Of JObject)() _
                   .Select(Function(sec) ToNum(sec?("depth_to"), Double.NaN)) _
                   .Where(Function(x) Not Double.IsNaN(x)) _
                   .ToList()

        If maxDepth.Any() Then Return maxDepth.Max()

        Return sections.OfType(Of JObject)().Select(Function(sec) ToNum(sec?("length"))).ToList.Sum()

    End Function

    ' ─────────────────────────────────────────────────────────────────────────────
    '  OuterPerimeterAndArea
    '
    '  Returns (perimeter, toeArea, Deq, coreArea) from SECTION-LEVEL Shape_description,
    '  with stage-level general dimensions as fallback for circular piles.
    '
    '  Parameters:
    '      section  - Section-level JObject (should have structural_properties.Shape_description)
    '      stageGeneralDims - Stage-level general dimensions string (e.g. "circular pile with [dout=110cm, din=0] section")
    ' ─────────────────────────────────────────────────────────────────────────────
    Private Function OuterPerimeterAndArea(
            section As JObject,
            stageGeneralDims As String
        ) As (Double, Double, Double, Double)

        ' Parse shape info from SECTION-LEVEL Shape_description
        Dim shapeDescLower As String = ToStr(section?("structural_properties")?("Shape_description")).ToLowerInvariant()

        ' Initialize variables for circular pile calculations
        Dim outerDiameter As Double = 0.0
        Dim innerDiameter As Double = 0.0

        ' Try to get dimensions from stage-level general dims (preferred for circular)
        If Not String.IsNullOrWhiteSpace(stageGeneralDims) Then
            ' Stage-level dimensions are parsed up front whatever the shape, but only the circular
            ' branch uses them. Rectangular piles take their size from the section's own
            ' Shape_description.
            Try
                Dim gdims = ParseCircDims(stageGeneralDims)
                outerDiameter = gdims.Item1
                innerDiameter = gdims.Item2
            Catch

            End Try
        End If

        ' Any description containing "rect" counts as rectangular; every other shape, including a
        ' blank description, goes down the circular branch.
        If shapeDescLower.Contains("rect") Then
            ' ── Rectangular cross-section — use SECTION-LEVEL dimensions ──
            Dim dims = ParseRectDims(ToStr(section?("structural_properties")?("Shape_description")))
            Dim w = dims.Item1
            Dim h = dims.Item2

            Dim area = w * h ' Toe area is same as gross area
            ' Deq is the diameter of the circle with the same area. Example: 40 x 60 cm gives area
            ' 0.24 m², Deq ≈ 0.553 m and perimeter 2.0 m, with a core area of 0.
            Dim Deq = Math.Sqrt(4.0 * area / Math.PI)
            Dim perimeter = 2 * (w + h)
            Return (perimeter, area, Deq, 0.0)
        Else
            ' ── Circular – use STAGE-LEVEL Dout/Din ──
            If outerDiameter <= 0 Then
                ' A circular pile without a positive outer diameter cannot be sized; this throw
                ' makes TransformObject zero all geometry for that pile.
                Throw New Exception($"Could not parse circular dimensions from '{stageGeneralDims}' / '{shapeDescLower}'")
            End If

            ' Outer area (full pile cross-section area)
            Dim aOut As Double = Math.PI * Math.Pow(outerDiameter, 2) / 4.0

            ' Toe area: for closed-end piles this equals gross cross-section;
            ' the plugged-vs-open logic is handled by the caller via tip_plugged.
            Dim aIn As Double = If(innerDiameter > 0, Math.PI * Math.Pow(innerDiameter, 2) / 4.0, 0.0)
            ' toeArea is always the gross outer area, even when an inner diameter is parsed; the
            ' caller deducts the hollow core aIn for an unplugged tip.
            Dim toeArea As Double = aOut  ' caller decides if toe = outer or inner

            ' For a circle, Deq is simply the outer diameter. Example: D = 80 cm gives perimeter ≈
            ' 2.513 m, toe area ≈ 0.503 m², Deq 0.8 m and core 0.
            Dim perimeter As Double = Math.PI * outerDiameter
            Dim D_eq As Double = outerDiameter

            Return (perimeter, toeArea, D_eq, aIn)
        End If

    End Function

#End Region


#Region "Soil"
    ''' <summary>
    ''' Returns the soil layer for a given elevation from a pre-sorted layer list.
    ''' layersSorted must be ordered by top_elevation descending (highest first).
    ''' </summary>
    Private Function LayerAtElev(layersSorted As List(Of JObject), elev As Double) As JObject
        ' Each layer spans from its own top_elevation down to, but excluding, the next layer's
        ' top, and the last layer extends to -1e9. With tops 10, 5 and 0, elevation 7 falls in the
        ' first layer and elevation 5 in the second. A layer without top_elevation reads as
        ' negative infinity and never matches. The list must not be empty, because the fallbacks
        ' index its first and last entries.
        For i = 0 To layersSorted.Count - 1
            Dim top = ToDbl(layersSorted(i)?("top_elevation"), Double.NegativeInfinity)
            Dim bot = If(i + 1 < layersSorted.Count,
                          ToDbl(layersSorted(i + 1)?("top_elevation"), -1.0E+9),
                          -1.0E+9)
            If elev <= top AndAlso elev > bot Then Return layersSorted(i)
        Next
        ' Above the top layer, a freshly built all-zero layer is returned. Anything still
        ' unmatched gets the deepest layer, such as elevations below -1e9 or in gaps left by
        ' missing tops.
        If elev > ToDbl(layersSorted(0)?("top_elevation"), Double.NegativeInfinity) Then _
        Return MakeZeroSoilLayer()
        Return layersSorted.Last()
    End Function

    ''' <summary>
    ''' Computes effective vertical stress at target elevation, integrating layer-by-layer.
    ''' </summary>
    Private Function EffectiveVerticalStressAtElev(
            layersSorted As List(Of JObject),
            groundEl As Double,
            waterEl As Double,
            targetEl As Double
        ) As Double

        ' A target above ground carries no overburden. Below ground, the loop walks down from
        ' groundEl layer by layer, adding unit weight times slice thickness until it reaches
        ' targetEl.
        If targetEl > groundEl Then Return 0.0

        Dim ELeftBound = groundEl
        Dim elevTarget = targetEl
        Dim totalStress = 0.0

        Do While ELeftBound > elevTarget

            Dim layer = LayerAtElev(layersSorted, ELeftBound - 0.000001)

            ' Missing unit weights default to 18 kN/m³.
            Dim layerGamma = ToDbl(layer?("soil")?("unit_weight_total"), 18.0)

            Dim idx = layersSorted.IndexOf(layer)
            ' Each slice ends at the next layer's top or at the target, whichever is higher. For
            ' the last layer, or a layer not found in the list, the boundary is -1e9, so the slice
            ' runs to the target.
            Dim bottomElevation As Double = Math.Max(If(idx >= 0 AndAlso idx + 1 < layersSorted.Count,
                                            ToDbl(layersSorted(idx + 1)?("top_elevation"), -1.0E+9),
                                            -1.0E+9), elevTarget)

            totalStress += layerGamma * (ELeftBound - bottomElevation)
            ELeftBound = bottomElevation

        Loop

        ' Subtract buoyancy if below ground water
        Dim buoyancy = If(targetEl < waterEl, GAMMA_W * (waterEl - targetEl), 0.0)

        ' Example: ground 10, layers topped at 10 (18 kN/m³) and 5 (20 kN/m³), water at 8 and
        ' target 2. That gives 18·5 + 20·3 = 150 kPa total, minus 9.81·6 = 58.86 for buoyancy,
        ' about 91.1 kPa; the result never drops below zero.
        Return Math.Max(totalStress - buoyancy, 0.0)

    End Function

    ' ─────────────────────────────────────────────────────────────────────────────
    '  SampleSoilSeries2
    '
    '  Returns a JObject of soil column arrays.
    '  - m_factor   : hyperbolic factor from the elasticity parameters
    '  - sigma_v_eff: effective overburden stress (kPa) as stored on each layer
    ' ─────────────────────────────────────────────────────────────────────────────
    Private Function SampleSoilSeries2(
            soilProfile As JArray,
            groundEl As Double,
            waterEl As Double,
            L As Double,
            PileElevation As Double
        ) As JObject

        ' Builds one array per soil property, and each receives exactly one entry per layer
        ' object. Index i in every column therefore refers to the same layer, in the input order;
        ' layers are not re-sorted.
        Dim elevs As New JArray()
        Dim names As New JArray()
        Dim desc As New JArray()
        Dim soilTypeName As New JArray()
        Dim Phi As New JArray()
        Dim Su As New JArray()
        Dim Cohesion As New JArray()
        Dim gamma_tot As New JArray()
        Dim E_soil As New JArray()
        Dim OCR As New JArray()
        Dim Ko As New JArray()
        Dim m_factor As New JArray()
        Dim sigma_v_eff As New JArray()
        Dim rockType As New JArray()
        Dim rockTypeName As New JArray()
        Dim rockQuality As New JArray()
        Dim RQD As New JArray()
        Dim TiebackBond As New JArray()
        Dim soilNailBond As New JArray()
        Dim ConcreteWallBond As New JArray()
        Dim unconfinedCompressiveStrength As New JArray()

        ' A null profile still yields every column key with empty arrays, which keeps the record
        ' shape fixed. TransformObject only calls this with a non-empty array.
        If soilProfile Is Nothing Then
            Return New JObject From {
        {"name", names}, {"top_elev", elevs}, {"description", desc},
        {"soil_type_name", soilTypeName},
        {"phi", Phi}, {"su", Su}, {"cohesion", Cohesion},
        {"gamma_tot", gamma_tot}, {"E_soil", E_soil},
        {"OCR", OCR}, {"Ko", Ko}, {"m_factor", m_factor},
        {"sigma_v_eff_mid", sigma_v_eff},
        {"rock_type", rockType}, {"rock_type_name", rockTypeName},
        {"rock_quality", rockQuality}, {"rqd", RQD},
        {"tieback_bond", TiebackBond},
        {"soil_nail_bond", soilNailBond},
        {"concrete_wall_bond", ConcreteWallBond},
        {"unconfined_compressive_strength", unconfinedCompressiveStrength}
    }
        End If


        ' JSON can contain Nothing elements; OfType filters safely
        For Each layer As JObject In soilProfile.OfType(Of JObject)()
            ' Missing sub-objects are replaced by empty ones, so every lookup below falls through
            ' to its default instead of failing.
            Dim soilCfg = TryCast(layer?("soil"), JObject)
            If soilCfg Is Nothing Then soilCfg = New JObject()

            Dim strength = TryCast(soilCfg?("strength_parameters"), JObject)
            If strength Is Nothing Then strength = New JObject()

            Dim elasticity = TryCast(soilCfg?("elasticity_parameters"), JObject)
            If elasticity Is Nothing Then elasticity = New JObject()

            Dim rock = TryCast(soilCfg?("rock_parameters"), JObject)
            If rock Is Nothing Then rock = New JObject()

            Dim bond = TryCast(soilCfg?("bond_parameters"), JObject)
            If bond Is Nothing Then bond = New JObject()

            ' Rock columns are filled only when rock_quality is present and not JSON null; other
            ' rock fields on their own do not count.
            Dim hasRockQuality As Boolean = (rock?("rock_quality") IsNot Nothing AndAlso
                                             Not (rock("rock_quality").Type = JTokenType.Null))

            ' top_elevation
            elevs.Add(ToNum(layer?("top_elevation"), 0.0))

            ' name
            Dim n = ToStr(soilCfg?("name"))
            ' A blank or missing name falls back to soil_type_name.
            If n = "" Then n = ToStr(soilCfg?("soil_type_name"))
            names.Add(n)

            ' description
            desc.Add(ToStr(soilCfg?("description")))

            ' soil_type_name
            soilTypeName.Add(ToStr(soilCfg?("soil_type_name")))

            ' Strengths & deformability
            Phi.Add(ToNum(strength?("friction_angle"), 0.0))
            Su.Add(ToNum(strength?("undrained_shear_strength"), 0.0))
            Cohesion.Add(ToNum(strength?("cohesion"), 0.0))

            ' Absent values take defaults: 18 kN/m³ unit weight, 20000 for youngs_modulus, OCR 1
            ' and Ko 0.5. OCR and Ko are read from the layer itself, not from the soil or strength
            ' objects.
            gamma_tot.Add(ToNum(soilCfg?("unit_weight_total"), 18.0))
            E_soil.Add(ToNum(elasticity?("youngs_modulus"), 20000.0))
            m_factor.Add(ToNum(elasticity?("hyperbolic_factor"), 0.0))
            OCR.Add(ToNum(layer?("OCR"), 1.0))
            Ko.Add(ToNum(layer?("Ko"), 0.5))

            ' ──  sigma_v_eff_mid  ─────────────────────────────────────────────
            sigma_v_eff.Add(ToNum(layer?("sigma_v_eff_mid"), 0.0))

            ' Bond – absent column collects -1.0
            If HasAnyProps(bond) Then
                ' Once the bond object has any property, each bond field missing from it still
                ' becomes -1. So -1 means no value in all three columns, whether the bond object
                ' is absent or only partly filled.
                TiebackBond.Add(ToNum(bond?("tieback_bond"), -1.0))
                soilNailBond.Add(ToNum(bond?("soil_nail_bond"), -1.0))
                ConcreteWallBond.Add(ToNum(bond?("concrete_wall_bond"), -1.0))
            Else
                TiebackBond.Add(-1)
                soilNailBond.Add(-1)
                ConcreteWallBond.Add(-1)
            End If

            ' Rock
            If hasRockQuality Then
                ' rock_type goes through ToInt, so 2.7 or "2.7" becomes 2. Rock fields missing
                ' from a rock layer default to 0, which differs from the -1 used for non-rock
                ' layers.
                rockType.Add(ToInt(rock?("rock_type"), 0))
                rockTypeName.Add(ToStr(rock?("rock_type_name")))
                rockQuality.Add(ToNum(rock?("rock_quality"), 0.0))
                unconfinedCompressiveStrength.Add(ToNum(rock?("unconfined_compressive_strength"), 0.0))
                RQD.Add(ToNum(rock?("rqd"), 0.0))
            Else
                ' Non-rock layers get -1 in the numeric rock columns and "N/A" as the type name.
                rockType.Add(-1)
                rockTypeName.Add("N/A")
                rockQuality.Add(-1)
                RQD.Add(-1)
                unconfinedCompressiveStrength.Add(-1)

            End If
        Next


        ' The key order here fixes the property order of Soilprofiles in the output;
        ' TransformObject appends SPT_Records after these keys.
        Return New JObject From {
        {"name", names}, {"top_elev", elevs}, {"description", desc},
        {"soil_type_name", soilTypeName},
        {"phi", Phi}, {"su", Su}, {"cohesion", Cohesion},
        {"gamma_tot", gamma_tot}, {"E_soil", E_soil},
        {"OCR", OCR}, {"Ko", Ko}, {"m_factor", m_factor},
        {"sigma_v_eff_mid", sigma_v_eff},
        {"rock_type", rockType}, {"rock_type_name", rockTypeName},
        {"rock_quality", rockQuality}, {"rqd", RQD},
        {"tieback_bond", TiebackBond},
        {"soil_nail_bond", soilNailBond},
        {"concrete_wall_bond", ConcreteWallBond},
        {"unconfined_compressive_strength", unconfinedCompressiveStrength}
    }

    End Function

#Region "bond functions"
    ''' <summary>
    ''' Converts by token type. Integers pass through Long, floats are truncated toward zero (2.9 →
    ''' 2, -2.9 → -2), booleans give 1 or 0, and strings try an integer parse, then a float parse.
    ''' Any exception, such as an integer outside Int32 range in CInt, returns def, and so does any
    ''' other token type.
    ''' </summary>
    Private Function ToInt(tok As JToken, Optional def As Integer = 0) As Integer
        If tok Is Nothing OrElse tok.Type = JTokenType.Null Then
            Return def
        End If

        Try
            Select Case tok.Type
                Case JTokenType.Integer
                    Return CInt(tok.Value(Of Long)())
                Case JTokenType.Float
                    Return CInt(Fix(tok.Value(Of Double)()))
                Case JTokenType.Boolean
                    Return If(tok.Value(Of Boolean)(), 1, 0)
                Case JTokenType.String
                    Dim s = tok.Value(Of String)().Trim()
                    If s = "" Then Return def
                    Dim i As Integer
                    If Integer.TryParse(s, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, i) Then Return i
                    Dim d As Double
                    If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return CInt(Fix(d))
                    Return def
                Case Else
                    Return def
            End Select
        Catch
            Return def
        End Try

    End Function

    ''' <summary>
    ''' An object with any property counts, even if all its values are null.
    ''' </summary>
    Private Function HasAnyProps(o As JObject) As Boolean
        Return o IsNot Nothing AndAlso o.Properties().Any()
    End Function

#End Region

#End Region

#Region "SPT series"

    ''' <summary>
    ''' Converts the SPT record array into a flat series arrays.
    ''' Each entry: { "z_over_L", "N", "N60" }.
    ''' </summary>
    Private Function SptRecordsToSeries(spt As JObject, L As Double) As JArray
        ' A missing spt_record or DP array yields an empty list. Example: Z = 6 m with L = 20 m
        ' gives z_over_L 0.3, and SPT 15 with nEfficiency 72 gives N60 18. Without nEfficiency the
        ' factor is 60, so N60 equals N.
        Dim result As New JArray()
        If spt Is Nothing Then Return result

        Dim dp = TryCast(spt("DP"), JArray)
        If dp Is Nothing Then Return result

        Dim nEff As Double = ToDbl(spt("nEfficiency"), 60.0)
        ' The floor avoids dividing by zero. With L at 0, any positive Z maps to z_over_L 1 after
        ' clamping, and depths below the pile tip are clamped to 1 as well.
        Dim denom As Double = If(L > 1.0E-9, L, 1.0E-9)

        For Each rec In dp.OfType(Of JObject)()
            ' Missing Z or SPT values are written as 0 rather than dropping the point, so every DP
            ' object produces one entry.
            Dim zAbs As Double = ToDbl(rec("Z"), 0.0)
            Dim zOverL As Double = Math.Max(0.0, Math.Min(1.0, zAbs / denom))
            Dim N As Double = ToDbl(rec("SPT"), 0.0)
            Dim N60 As Double = N * (nEff / 60.0)
            result.Add(New JObject From {
            {"z_over_L", zOverL},
            {"N", N},
            {"N60", N60}
        })
        Next

        Return result
    End Function
#End Region

#Region "Output Extraction"

#Region "Fittness Ratio"

    ''' <summary>
    ''' Copies the two measured-to-predicted ratio keys from a stage when present, as doubles, with
    ''' 0 for unreadable values. Absent keys stay absent, and a null stage gives an empty object.
    ''' The key spellings must match the stage JSON exactly.
    ''' </summary>
    Private Function FitnessValues(stage As JObject) As JObject
        Dim result As New JObject()
        If stage Is Nothing Then Return result

        Dim predKey = "Fittness_Ratio_Measured_To_Predicted_AxialResponse"
        Dim revKey = "Fittness_Ratio_Measured_To_Predicted_AxialResponse_WithRevisedParamaters"

        If stage.ContainsKey(predKey) Then
            result(predKey) = ToDbl(stage(predKey), 0.0)
        End If
        If stage.ContainsKey(revKey) Then
            result(revKey) = ToDbl(stage(revKey), 0.0)
        End If
        Return result
    End Function

#End Region

#End Region

#Region "General Helpers"

    ''' <summary>
    ''' Reads numeric tokens natively, parses strings with the invariant culture, and maps booleans
    ''' to 1 or 0. Objects, arrays and unparsable strings return def; PileLengthFromSections relies
    ''' on this by passing NaN as the default.
    ''' </summary>
    Private Function ToNum(tok As JToken, Optional def As Double = 0.0) As Double
        If tok Is Nothing OrElse tok.Type = JTokenType.Null Then Return def
        Select Case tok.Type
            Case JTokenType.Integer : Return tok.Value(Of Long)()
            Case JTokenType.Float : Return tok.Value(Of Double)()
            Case JTokenType.Boolean : Return If(tok.Value(Of Boolean)(), 1.0, 0.0)
            Case JTokenType.String
                Dim s = tok.Value(Of String)().Trim()
                If s = "" Then Return def
                Dim d As Double
                If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then _
                Return d
        End Select
        Return def
    End Function

    ''' <summary>
    ''' Names are tried in the given order, and for each one an exact key match wins before a
    ''' case-insensitive scan. A property holding JSON null comes back as a null token, not Nothing.
    ''' </summary>
    Private Function PropCI(obj As JObject, ParamArray names() As String) As JToken
        If obj Is Nothing Then Return Nothing
        For Each nm In names
            Dim t = obj(nm) : If t IsNot Nothing Then Return t
            Dim p = obj.Properties().FirstOrDefault(Function(pr) String.Equals(pr.Name, nm, StringComparison.OrdinalIgnoreCase))
            If p IsNot Nothing Then Return p.Value
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Each call builds a new object, so a caller can change the result without affecting any
    ''' other. LayerAtElev returns one for elevations above the highest layer; its zero unit weight
    ''' adds nothing in the stress integration.
    ''' </summary>
    Public Function MakeZeroSoilLayer(Optional layerId As Integer = 0, Optional topElevation As Double = 0.0) As JObject
        Return New JObject From {
            {"layer_id", layerId},
            {"top_elevation", topElevation},
            {"OCR", 0},
            {"Ko", 0},
            {"soil_parameters", New JObject()},
            {"soil", New JObject From {
                {"name", ""},
                {"description", ""},
                {"soil_type", 0},
                {"soil_type_name", ""},
                {"strength_parameters", New JObject From {
                    {"friction_angle", 0},
                    {"dilatancy_angle", 0},
                    {"cohesion", 0},
                    {"undrained_shear_strength", 0},
                    {"ocr", 0},
                    {"min_lateral_pressure", 0},
                    {"min_lateral_k", 0}
                }},
                {"unit_weight_total", 0},
                {"unit_weight_dry", 0},
                {"elasticity_parameters", New JObject From {
                    {"model_type", 0},
                    {"is_drained", False},
                    {"is_undrained", False},
                    {"youngs_modulus", 0},
                    {"undrained_modulus", 0},
                    {"poissons_ratio", 0},
                    {"unloading_poissons_ratio", 0},
                    {"hyperbolic_factor", 0},
                    {"reference_stress", 0},
                    {"oedometer_modulus", 0}
                }},
                {"permeability", New JObject From {
                    {"horizontal_permeability", 0},
                    {"vertical_permeability", 0}
                }},
                {"py_model", 0},
                {"py_model_name", ""},
                {"spring_parameters", New JObject From {
                    {"spring_type", 0},
                    {"e50", 0},
                    {"k_reese", 0},
                    {"subgrade_modulus", 0}
                }}
            }}
        }
    End Function

#End Region

End Module

' Turns rows of pile test tables into typed result lists, and converts British National Grid
' eastings and northings to WGS84 latitude and longitude. Each Extract method walks the rows of
' one table, copies columns found by name into a new result object, parses numeric columns through
' SafeParseDouble or SafeParseInteger, and keeps only rows with a non-empty PILE_ID. The converter
' runs a fixed chain: grid to OSGB36 latitude/longitude on the Airy ellipsoid, then to
' Earth-centred Cartesian coordinates, a seven-parameter Helmert shift, and back to
' latitude/longitude on the WGS84 ellipsoid. The converter holds only constants and rotation
' fields set once in its constructor.
Imports System.Math
Imports DataTable = HelixPile.MOD_ImportDingo.DingoDataTable
Partial Module MOD_ImportDingo


    Partial Public Class DingoExcelImporter


#Region "Methods for extracting data from Excel"
        ''' <summary>
        ''' A null or empty table yields an empty list rather than Nothing, so the result can be
        ''' iterated directly. A column absent from a row leaves the matching property at its
        ''' default, and rows are not deduplicated, so two rows with the same PTST_ID both appear.
        ''' </summary>
        Private Function ExtractPileTests(ptstTable As DataTable) As List(Of DingoPileTest)

            Dim pileTests As New List(Of DingoPileTest)

            If ptstTable Is Nothing OrElse ptstTable.Rows.Count = 0 Then
                Return pileTests
            End If

            For Each row In ptstTable.Rows
                Dim pileTest As New DingoPileTest()

                ' Assign values from row dictionary
                If row.ContainsKey("PILE_ID") Then pileTest.PileId = row("PILE_ID")
                If row.ContainsKey("PTST_ID") Then pileTest.TestId = row("PTST_ID")
                If row.ContainsKey("PTST_TYPE") Then pileTest.LoadingType = row("PTST_TYPE")
                If row.ContainsKey("PTST_TIM") Then pileTest.TimeFromInstall = row("PTST_TIM")
                ' PTST_RATE is the only parsed column here, so text such as "n/a" becomes Nothing
                ' instead of throwing, while PTST_TIM is copied as raw text.
                If row.ContainsKey("PTST_RATE") Then pileTest.TestRate = SafeParseDouble(row("PTST_RATE"))
                If row.ContainsKey("PTST_REM") Then pileTest.Remarks = row("PTST_REM")

                ' Only add if PileId is present (required field)
                If pileTest.PileId IsNot Nothing AndAlso pileTest.PileId <> "" Then
                    pileTests.Add(pileTest)
                End If
            Next

            Return pileTests
        End Function


        ''' <summary>
        ''' Each row becomes one load/settlement reading. Readings for the same pile and test stay
        ''' separate in table order, because this method does no grouping or sorting.
        ''' </summary>
        Private Function ExtractStaticLoadTests(psltTable As DataTable) As List(Of DingoStaticLoadTestResult)
            Dim results As New List(Of DingoStaticLoadTestResult)

            If psltTable Is Nothing OrElse psltTable.Rows.Count = 0 Then
                Return results
            End If

            For Each row In psltTable.Rows
                Dim result As New DingoStaticLoadTestResult()

                ' Core identifiers
                If row.ContainsKey("PILE_ID") Then result.PileId = row("PILE_ID")
                If row.ContainsKey("PTST_ID") Then result.TestId = row("PTST_ID")

                ' Primary load cell
                If row.ContainsKey("PSLT_LOA1") Then result.Load = SafeParseDouble(row("PSLT_LOA1"))
                If row.ContainsKey("PSLT_SET1") Then result.Settlement = SafeParseDouble(row("PSLT_SET1"))
                If row.ContainsKey("PSLT_TIME") Then result.Time = SafeParseDouble(row("PSLT_TIME"))

                ' Secondary load cells
                If row.ContainsKey("PSLT_LOC2") Then result.LoadCell2Depth = row("PSLT_LOC2")
                ' For cells 2 to 4 the depth (LOC) is copied as text while load and settlement are
                ' parsed, so a non-numeric depth is kept verbatim but a non-numeric load becomes
                ' Nothing.
                If row.ContainsKey("PSLT_LOA2") Then result.LoadCell2Load = SafeParseDouble(row("PSLT_LOA2"))
                If row.ContainsKey("PSLT_SET2") Then result.LoadCell2Settlement = SafeParseDouble(row("PSLT_SET2"))

                If row.ContainsKey("PSLT_LOC3") Then result.LoadCell3Depth = row("PSLT_LOC3")
                If row.ContainsKey("PSLT_LOA3") Then result.LoadCell3Load = SafeParseDouble(row("PSLT_LOA3"))
                If row.ContainsKey("PSLT_SET3") Then result.LoadCell3Settlement = SafeParseDouble(row("PSLT_SET3"))

                If row.ContainsKey("PSLT_LOC4") Then result.LoadCell4Depth = row("PSLT_LOC4")
                If row.ContainsKey("PSLT_LOA4") Then result.LoadCell4Load = SafeParseDouble(row("PSLT_LOA4"))
                If row.ContainsKey("PSLT_SET4") Then result.LoadCell4Settlement = SafeParseDouble(row("PSLT_SET4"))

                If row.ContainsKey("PSLT_DESC") Then result.Description = row("PSLT_DESC")

                ' Only add if PileId is present
                If result.PileId IsNot Nothing AndAlso result.PileId <> "" Then
                    results.Add(result)
                End If
            Next

            Return results
        End Function

        Private Function ExtractCyclicLoadTests(cyclTable As DataTable) As List(Of DingoCyclicLoadTestResult)
            Dim results As New List(Of DingoCyclicLoadTestResult)

            If cyclTable Is Nothing OrElse cyclTable.Rows.Count = 0 Then
                Return results
            End If

            For Each row In cyclTable.Rows
                Dim result As New DingoCyclicLoadTestResult()

                If row.ContainsKey("PILE_ID") Then result.PileId = row("PILE_ID")
                If row.ContainsKey("PTST_ID") Then result.TestId = row("PTST_ID")
                ' CYCL_CYCL goes through SafeParseInteger, so a cycle number written as "3.0" or
                ' "3.5" becomes Nothing, not 3.
                If row.ContainsKey("CYCL_CYCL") Then result.CycleNumber = SafeParseInteger(row("CYCL_CYCL"))
                If row.ContainsKey("CYCL_LOAD") Then result.Load = SafeParseDouble(row("CYCL_LOAD"))
                If row.ContainsKey("CYCL_SET") Then result.Settlement = SafeParseDouble(row("CYCL_SET"))
                If row.ContainsKey("CYCL_TIME") Then result.Time = SafeParseDouble(row("CYCL_TIME"))
                If row.ContainsKey("CYCL_REM") Then result.Remarks = row("CYCL_REM")

                ' Only add if PileId is present
                If result.PileId IsNot Nothing AndAlso result.PileId <> "" Then
                    results.Add(result)
                End If
            Next

            Return results
        End Function


#End Region

#Region "Helper functions"
        ''' <summary>
        ''' Returns Nothing for null, empty, whitespace-only or unparsable text, which keeps a
        ''' missing value apart from a real 0. Example: "12.5" gives 12.5, while " " and "abc" give
        ''' Nothing. With no culture argument, TryParse reads the text using the current culture's
        ''' number format.
        ''' </summary>
        Private Function SafeParseDouble(value As String) As Double?
            If String.IsNullOrWhiteSpace(value) Then Return Nothing
            Dim result As Double
            If Double.TryParse(value, result) Then
                Return result
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Same rules as SafeParseDouble, but the default integer parse rejects a decimal point, so
        ''' "7" gives 7 and "7.0" gives Nothing.
        ''' </summary>
        Private Function SafeParseInteger(value As String) As Integer?
            If String.IsNullOrWhiteSpace(value) Then Return Nothing
            Dim result As Integer
            If Integer.TryParse(value, result) Then
                Return result
            End If
            Return Nothing
        End Function

#End Region

    End Class


    ''' <summary>
    ''' Nothing changes after construction, so one instance can convert many points.
    ''' ConvertOSGBToWGS84 is its only public method and calls the private steps in the order they
    ''' require.
    ''' </summary>
    Public Class OSGBToWGS84PreciseConverter

        ' Airy 1830 ellipsoid
        Private Const a_OSGB As Double = 6377563.396
        Private Const b_OSGB As Double = 6356256.909

        ' WGS84 ellipsoid
        Private Const a_WGS84 As Double = 6378137.0
        Private Const b_WGS84 As Double = 6356752.314245

        ' National Grid projection
        Private Const F0 As Double = 0.9996012717
        ''' <summary>
        ''' lat0 and lon0 are the true origin in degrees; E0 and N0 are the grid coordinates of that
        ''' origin in metres and are subtracted before any projection maths.
        ''' </summary>
        Private Const lat0 As Double = 49.0
        Private Const lon0 As Double = -2.0
        Private Const E0 As Double = 400000.0
        Private Const N0 As Double = -100000.0

        ' Helmert parameters OSGB36 -> WGS84
        Private Const tx As Double = 446.448
        Private Const ty As Double = -125.157
        Private Const tz As Double = 542.06
        Private Const s As Double = -0.0000204894
        ''' <summary>
        ''' Used as the small-angle rotation terms of the linearised rotation matrix in
        ''' HelmertTransform; they are assigned in the constructor.
        ''' </summary>
        Private ReadOnly rx As Double
        Private ReadOnly ry As Double
        Private ReadOnly rz As Double

        Public Sub New()
            rx = 0.00000072819014902652309
            ry = 0.0000011974897923405538
            rz = 0.000004082616008623402
        End Sub

        ''' <summary>
        ''' Inverts the Transverse Mercator projection on the Airy ellipsoid and returns OSGB36
        ''' degrees. It first iterates the latitude phi until the meridional arc M matches the
        ''' northing offset dN to within 0.00001 m, then applies series in powers of dE at that
        ''' latitude.
        ''' </summary>
        Private Function ConvertGridToOSGB36LatLon(easting As Double, northing As Double) As Coordinate
            Dim dE As Double = easting - E0
            Dim dN As Double = northing - N0
            Dim e2 As Double = (a_OSGB * a_OSGB - b_OSGB * b_OSGB) / (a_OSGB * a_OSGB)
            Dim n As Double = (a_OSGB - b_OSGB) / (a_OSGB + b_OSGB)
            Dim n2 As Double = n * n
            Dim n3 As Double = n * n * n
            Dim phi0 As Double = lat0 * PI / 180
            Dim phi As Double = phi0
            Dim M As Double = 0

            ' Each pass corrects phi by the remaining northing error divided by a*F0. The first
            ' pass starts from phi0 with M = 0, so it adds dN/(a*F0): northing 500000 gives dN =
            ' 600000 and a first step of about 0.0941 rad.
            Do
                phi = (dN - M) / (a_OSGB * F0) + phi
                Dim Ma As Double = (1 + n + 1.25 * n2 + 1.25 * n3) * (phi - phi0)
                Dim Mb As Double = (3 * n + 3 * n2 + 2.625 * n3) * Sin(phi - phi0) * Cos(phi + phi0)
                Dim Mc As Double = (1.875 * n2 + 1.875 * n3) * Sin(2 * (phi - phi0)) * Cos(2 * (phi + phi0))
                Dim Md As Double = (35.0 / 24.0) * n3 * Sin(3 * (phi - phi0)) * Cos(3 * (phi + phi0))
                M = b_OSGB * F0 * (Ma - Mb + Mc - Md)
            Loop While Abs(dN - M) >= 0.00001

            Dim cosPhi As Double = Cos(phi)
            Dim sinPhi As Double = Sin(phi)
            Dim tanPhi As Double = Tan(phi)
            Dim tan2 As Double = tanPhi * tanPhi
            Dim tan4 As Double = tan2 * tan2
            Dim tan6 As Double = tan4 * tan2
            Dim secPhi As Double = 1 / cosPhi
            ' nu and rho are the transverse and meridional radii of curvature at phi, both scaled
            ' by F0; eta2 is their ratio minus one and feeds the VIII coefficient.
            Dim nu As Double = a_OSGB * F0 / Sqrt(1 - e2 * sinPhi * sinPhi)
            Dim rho As Double = a_OSGB * F0 * (1 - e2) / Pow(1 - e2 * sinPhi * sinPhi, 1.5)
            Dim eta2 As Double = nu / rho - 1

            Dim coefVII As Double = tanPhi / (2 * rho * nu)
            Dim coefVIII As Double = tanPhi / (24 * rho * nu * nu * nu) * (5 + 3 * tan2 + eta2 - 9 * tan2 * eta2)
            Dim coefIX As Double = tanPhi / (720 * rho * nu * nu * nu * nu * nu) * (61 + 90 * tan2 + 45 * tan4)
            Dim coefX As Double = secPhi / nu
            Dim coefXI As Double = secPhi / (6 * nu * nu * nu) * (nu / rho + 2 * tan2)
            Dim coefXII As Double = secPhi / (120 * nu * nu * nu * nu * nu) * (5 + 28 * tan2 + 24 * tan4)
            Dim coefXIIA As Double = secPhi / (5040 * nu * nu * nu * nu * nu * nu * nu) * (61 + 662 * tan2 + 1320 * tan4 + 720 * tan6)

            ' On the central meridian the series vanish: easting 400000 gives dE = 0, so lat
            ' equals phi exactly and lon is exactly lon0, -2 degrees.
            Dim lat As Double = phi - coefVII * dE * dE + coefVIII * dE * dE * dE * dE - coefIX * dE * dE * dE * dE * dE * dE
            Dim lon As Double = lon0 * PI / 180 + coefX * dE - coefXI * dE * dE * dE + coefXII * dE * dE * dE * dE * dE - coefXIIA * dE * dE * dE * dE * dE * dE * dE

            Return New Coordinate(lat * 180 / PI, lon * 180 / PI)
        End Function

        ''' <summary>
        ''' Maps OSGB36 Cartesian metres to WGS84 Cartesian metres with a translation, a scale and
        ''' the linearised rotations. The factor 1+s is 0.9999795106, so an X of 3,900,000 m shrinks
        ''' by about 79.9 m before tx is added.
        ''' </summary>
        Private Function HelmertTransform(x As Double, y As Double, z As Double) As Double()
            Dim xOut As Double = tx + (1 + s) * x - rz * y + ry * z
            Dim yOut As Double = ty + rz * x + (1 + s) * y - rx * z
            Dim zOut As Double = tz - ry * x + rx * y + (1 + s) * z
            Return New Double() {xOut, yOut, zOut}
        End Function

        ''' <summary>
        ''' Expects degrees and the a and b of the ellipsoid the latitude belongs to. No height term
        ''' is added, so the point is placed on the ellipsoid surface, and z carries the (1-e2)
        ''' factor for the flattened polar axis.
        ''' </summary>
        Private Function ConvertLatLonToCartesian(lat As Double, lon As Double, a As Double, b As Double) As Double()
            Dim latRad As Double = lat * PI / 180
            Dim lonRad As Double = lon * PI / 180
            Dim e2 As Double = (a * a - b * b) / (a * a)
            Dim sinLat As Double = Sin(latRad)
            Dim cosLat As Double = Cos(latRad)
            Dim nu As Double = a / Sqrt(1 - e2 * sinLat * sinLat)
            Dim x As Double = nu * cosLat * Cos(lonRad)
            Dim y As Double = nu * cosLat * Sin(lonRad)
            Dim z As Double = (1 - e2) * nu * sinLat
            Return New Double() {x, y, z}
        End Function

        ''' <summary>
        ''' Longitude comes straight from Atan2. Latitude starts from the estimate Atan2(z, p(1-e2))
        ''' and is refined at most 10 times, stopping once a step moves it by less than 1e-10 rad;
        ''' without convergence the tenth estimate is returned.
        ''' </summary>
        Private Function ConvertCartesianToLatLon(x As Double, y As Double, z As Double, a As Double, b As Double) As Coordinate
            Dim e2 As Double = (a * a - b * b) / (a * a)
            Dim lon As Double = Atan2(y, x)
            Dim p As Double = Sqrt(x * x + y * y)
            Dim lat As Double = Atan2(z, p * (1 - e2))

            For iteration As Integer = 1 To 10
                Dim sinLat As Double = Sin(lat)
                Dim nu As Double = a / Sqrt(1 - e2 * sinLat * sinLat)
                Dim newLat As Double = Atan2(z + e2 * nu * sinLat, p)
                If Abs(newLat - lat) < 0.0000000001 Then
                    Exit For
                End If
                lat = newLat
            Next

            Return New Coordinate(lat * 180 / PI, lon * 180 / PI)
        End Function

        ''' <summary>
        ''' The Cartesian step must use the Airy a and b that produced the OSGB36 latitude, and the
        ''' final inverse must use the WGS84 a and b of the Helmert output. Swapping either pair
        ''' shifts every result by the difference between the two ellipsoids.
        ''' </summary>
        Public Function ConvertOSGBToWGS84(easting As Double, northing As Double) As Coordinate
            Dim osgbLatLon As Coordinate = ConvertGridToOSGB36LatLon(easting, northing)
            Dim cartesianOSGB As Double() = ConvertLatLonToCartesian(osgbLatLon.Latitude, osgbLatLon.Longitude, a_OSGB, b_OSGB)
            Dim cartesianWGS84 As Double() = HelmertTransform(cartesianOSGB(0), cartesianOSGB(1), cartesianOSGB(2))
            Return ConvertCartesianToLatLon(cartesianWGS84(0), cartesianWGS84(1), cartesianWGS84(2), a_WGS84, b_WGS84)
        End Function

        ''' <summary>
        ''' Holds decimal degrees with latitude first; being a Structure, it is copied on
        ''' assignment.
        ''' </summary>
        Public Structure Coordinate
            Public Latitude As Double
            Public Longitude As Double

            Public Sub New(lat As Double, lon As Double)
                Latitude = lat
                Longitude = lon
            End Sub
        End Structure

    End Class

End Module

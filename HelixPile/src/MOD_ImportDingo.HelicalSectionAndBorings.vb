' Converts an imported site-investigation file into the program's objects. One method builds a
' helical anchor for a pile, with a circular hollow section and identical plates, and also sets
' the pile's name and level. Other methods fill the project details and the map reference, read
' concrete grades, drilling fluids and flange thickness, and rebuild the project's soils and
' borings. ImportBoringsFromDingo clears and refills P3.Soils before it builds the borings,
' because each boring layer refers to a soil by its index in that list.
Imports System.Text.RegularExpressions

Partial Module MOD_ImportDingo

    Partial Public Class DingoImporter


        ''' <summary>
        ''' Returns a new anchor and writes into o.MyPile. When p.GroundLevel is missing, the pile
        ''' head takes the elevation of layer 1 of boring b, so b must hold at least two layers.
        ''' </summary>
        Public Shared Function ImportHelicalSection(ByRef p As DingoPile, ByRef o As Pile, ByRef b As Boring, ByRef iCONC As Integer, ByRef MyI As ProjectInformation) As Helical_Anchor
            Dim MyA As New Helical_Anchor
            o.MyPile.Name = p.Id
            o.MyPile.GeneralType = 1


            Dim PileType As MOD_SteelBeams.SteelBeam
            PileType = New MOD_SteelBeams.SteelBeam
            PileType.Type = 0

            If p.GroundLevel Is Nothing Then
                o.MyPile.Z = b.MyLayers(1).EL
            Else
                o.MyPile.Z = p.GroundLevel
            End If


            o.MyPile.Angle = 90  'mark there is no angle and it goes straigt down


            PileType.Fy = Steel(0).Fb
            PileType.E = Steel(0).E
            PileType.Type = 1
            Dim pD As Double
            Dim pWT As Double
            pD = p.Dimension * 100
            pWT = 0
            If p.WallThickness IsNot Nothing Then pWT = p.WallThickness * 100

            ' With no wall thickness given, the shaft area decides it. The area times 10000 is
            ' compared, rounded to 3 decimals, with the full disc area of pD. A match is treated
            ' as solid and gets 1.0, or 1.9 above pD 20; for pD 30 the disc area is 706.858. Any
            ' other area goes to GetPipeThickness.
            If pWT = 0 And p.ShaftArea IsNot Nothing Then
                If Math.Round(CDbl(p.ShaftArea * 10000), 3) = Math.Round(pD ^ 2 * Math.PI / 4, 3) Then
                    pWT = 1.0
                    If pD > 20 Then pWT = 1.9
                Else
                    pWT = GetPipeThickness(pD, p.ShaftArea * 10000)
                End If
            End If
            ' Catches every case where the steps above still left zero, including a missing shaft
            ' area.
            If pWT = 0 Then pWT = 1.25
            ' Both values are scaled by 100 again for the label, so pD 30 and pWT 1.9 give
            ' "CHS3000x190".
            PileType.Name = "CHS" & Math.Round(pD * 100, 1) & "x" & Math.Round(pWT * 100, 1)
            PileType.tP = pWT
            PileType.T = pWT
            ' PileType.D, A, Zxx, Sxx, J and rT, which are read below, are not assigned in this
            ' method before this call.
            Call InterfaceAdditionalFunctions.CalculateSteelbeamPipe(PileType, pD, pWT)

            '          end section

            Dim pT, pDh As Double   'thickness and Dh diameter
            pDh = 0.3
            pT = 1.5
            Dim pl As New Helical_Plate
            ' The default diameter of 0.3 is kept when BaseDimension is Nothing or does not parse.
            If p.BaseDimension IsNot Nothing Then
                ' The value is parsed into a temporary, so the 0.3 default survives when
                ' BaseDimension is Nothing or does not parse.
                Dim parsedDh As Double
                If Double.TryParse(p.BaseDimension, parsedDh) Then pDh = parsedDh
            End If
            ' The spacing is three times the diameter before scaling, so a BaseDimension of "0.4"
            ' gives S 1.2 and Dh 40.
            pl.S = pDh * 3
            pDh = pDh * 100
            pl.Dh = pDh
            pl.Th = pT
            ' Depends on PileType.D, so the pipe section must already be calculated.
            pl.AhelixEffective = pl.RecalculateArea(PileType.D, MyI, -1)
            pl.Qs = 3000
            pl.QsAll = 3000

            MyA.Name = PileType.Name
            MyA.Dp = PileType.D
            MyA.Tp = PileType.tP
            MyA.A = PileType.A
            MyA.Zxx = PileType.Zxx
            MyA.Sxx = PileType.Sxx
            MyA.SectionType = 0
            MyA.Fy = Steel(0).Fb * 1.5
            MyA.Fu = Steel(0).Fut(0) - Steel(0).Fb
            MyA.E = Steel(0).E
            MyA.J = PileType.J
            MyA.r = PileType.rT
            MyA.kT = 8
            MyA.InitialOffset = 0.15
            Dim N As Integer
            N = 1
            ' The checks run in order and the last match wins, so "2 or 4" gives 4 plates. Text
            ' with none of these digits keeps a single plate.
            If p.Remarks IsNot Nothing Then
                If p.Remarks.Contains("2") Then N = 2
                If p.Remarks.Contains("3") Then N = 3
                If p.Remarks.Contains("4") Then N = 4
            End If
            ReDim MyA.MyPlates(N - 1)
            ' Every plate is a copy of the one template, so all plates share the same diameter,
            ' thickness and spacing.
            For I As Integer = 0 To N - 1
                MyA.MyPlates(I) = New Helical_Plate
                pl.CopyTo(MyA.MyPlates(I))
            Next
            ' Runs only after the plate array is filled, so the recalculations see every plate.
            MyA.RecalculateBasicProperties()
            MyA.RecalcTorsionParameters(True, True, True)
            MyA.UseDifferentPlates = True

            Return MyA
        End Function


        ''' <summary>
        ''' Captures only the first two digits after "C" and needs a slash straight after them.
        ''' "Concrete C32/40" returns 32, while "C100/115" finds no match and returns 0. Null text
        ''' makes Regex.Match throw, and the handler then returns 0.
        ''' </summary>
        Public Function ExtractConcreteStrength(ByVal text As String) As Double?
            Try
                ' Define the regular expression pattern to match concrete strength values
                Dim pattern As String = "C(\d{2})/\d{2}"

                ' Use Regex to find the first match in the text
                Dim match As Match = Regex.Match(text, pattern, RegexOptions.IgnoreCase)

                If match.Success Then
                    ' Extract and return the matched concrete strength value
                    Return Double.Parse(match.Groups(1).Value)
                Else
                    ' Return 0 if no match is found
                    Return 0
                End If
            Catch ex As Exception
                ' Handle any exceptions and return 0
                Return 0
            End Try
        End Function

        Public Function RecognizeDrillingFluid(ByRef s As String) As Integer
            If s Is Nothing Then Return 0

            Dim lowerS As String = s.ToLower()

            ' "bent" is tested before "poly", so text that holds both returns 1. The test ignores
            ' case.
            If lowerS.Contains("bent") Then
                Return 1 'DrillingShaftMudType.Bentonites
            ElseIf lowerS.Contains("poly") Then
                Return 2 'DrillingShaftMudType.Polymer
            Else
                Return 0 '  DrillingShaftMudType.NoMud
            End If
        End Function


        Public Sub SetProjectInfoFromInfo(ByRef d As DingoFile, ByRef MyI As ProjectInformation)
            ' Resets the project information before filling it, so fields this import does not set
            ' do not keep older values.
            ResetProjectInfo(MyI, 2)
            MyI.Name = d.ProjectInfo.Name
            MyI.MyYear = d.ProjectInfo.Year
            MyI.MyCity = d.ProjectInfo.Location
            MyI.MyCountry = "UK"
            ' The word-boundary match ignores case and keeps "Busan" from counting as USA.
            If MyI.MyCity IsNot Nothing AndAlso Regex.IsMatch(MyI.MyCity, "\busa\b", RegexOptions.IgnoreCase) Then MyI.MyCountry = "USA"

            ' These tests are case-sensitive and run in sequence, so the last country found wins.
            ' "Toronto, Canada, USA" ends as Canada.
            If d.ProjectInfo.Location IsNot Nothing Then
                Dim loc As String = d.ProjectInfo.Location
                If loc.Contains("USA") Or loc.Contains("United States") Then
                    MyI.MyCountry = "USA"
                End If
                If loc.Contains("Canada") Then
                    MyI.MyCountry = "Canada"
                End If
                If loc.Contains("Italy") Then
                    MyI.MyCountry = "Italy"
                End If
                If loc.Contains("Brazil") Then
                    MyI.MyCountry = "Brazil"
                End If
            End If
            MyI.Description = d.ProjectInfo.Remarks
        End Sub

        Public Shared Function GetFlangeThickness(bm As MOD_SteelBeams.SteelBeam) As Double
            ' --- GATHER INPUTS FROM SECTION PROPERTIES ---
            ' Get the steel area (A), depth (D), and flange width (bf) from the section object.
            Dim bf As Double = bm.bf
            Dim D As Double = bm.D
            Dim A As Double = bm.A

            ' --- QUADRATIC SOLVE FOR FLANGE THICKNESS ---
            ' Set up the quadratic equation: 2tf^2 - (2*bf + D) * tf + A = 0
            ' Solve using the quadratic formula for the positive real root.

            Dim a1 As Double = 2 * bf + D
            ' The quadratic has the form 2t² − a1·t + A = 0. For example, bf 10, D 20 and A 38
            ' give a1 40 and a discriminant of 1296, so the roots are 19 and 1.
            Dim discriminant As Double = a1 * a1 - 8 * A
            If discriminant < 0 Then
                Throw New Exception("No real solution for flange thickness")
            End If
            Dim root1 As Double = (a1 + Math.Sqrt(discriminant)) / 4
            Dim root2 As Double = (a1 - Math.Sqrt(discriminant)) / 4
            ' For flange thickness, take the positive solution that's larger than zero (physically meaningful value).
            Dim tf As Double
            ' The smaller root is taken first. In the example it gives 1, not 19.
            If root2 > 0 Then
                tf = root2
            ElseIf root1 > 0 Then
                tf = root1
            Else
                Throw New Exception("No positive solution for flange thickness")
            End If

            ' --- RETURN THE CALCULATED FLANGE THICKNESS ---
            Return tf
        End Function

        Public Sub ImportLocationSiteToMapRef(ByRef d As DingoFile, ByRef m As MapReference, ByRef MyI As ProjectInformation)
            ' Stops at the first location whose easting and northing both parse. If none
            ' qualifies, m is left unchanged.
            For Each l As DingoLocation In d.Locations
                Dim X As Double
                Dim Y As Double

                If l IsNot Nothing AndAlso (l.Easting <> "" And l.Northing <> "") AndAlso
            (Double.TryParse(l.Easting, X) And Double.TryParse(l.Northing, Y)) Then

                    m.Address = MyI.MyAddress
                    m.City = MyI.MyCity
                    m.Country = MyI.MyCountry
                    Dim conv As New OSGBToWGS84PreciseConverter
                    Dim co As OSGBToWGS84PreciseConverter.Coordinate
                    ' Converts the easting and northing grid pair into latitude and longitude.
                    co = conv.ConvertOSGBToWGS84(X, Y)
                    m.RefLatitude = co.Latitude
                    m.RefLongitude = co.Longitude
                    Return 'we need just the first location to define the lat and longitude
                End If

            Next
        End Sub

        Public Sub ImportBoringsFromDingo(ByRef d As DingoFile, ByRef P3 As Project3D_Deep)
            If d.GeologyLayers Is Nothing Then Return

            Dim groundWaterLevel As Double = 3.0
            Dim refCoordinate As Double    'reference coordinate

            ' An unparsable value keeps the 3.0 default.
            Dim parsedGwl As Double
            If d.ProjectInfo.GroundWaterLevel IsNot Nothing AndAlso Double.TryParse(d.ProjectInfo.GroundWaterLevel, parsedGwl) Then groundWaterLevel = parsedGwl

            ' Soils are rebuilt from scratch, so any soil index held from an earlier import is no
            ' longer valid.
            Soil.ResizeList(P3.Soils, 0)

            For Each oLayer As GeologyLayer In d.GeologyLayers
                If oLayer.GeologyCode <> "" Then
                    ' A soil is added once for each code and description pair. Layers with an
                    ' empty geology code are skipped.
                    Dim iAlready As Integer = Soil.returnIndexFromName(P3.Soils, oLayer.GeologyCode, oLayer.Description)
                    If iAlready < 0 Then
                        Dim newSoil As Soil = CreateSoilFromCode(d, oLayer.GeologyCode, oLayer,
                                  groundWaterLevel, oLayer.Description, oLayer.LocationId)
                        newSoil.Description = oLayer.Description
                        P3.Soils.Add(newSoil)
                    End If
                End If
            Next
            P3.Borings.Clear()

            ' A placeholder boring is kept at index 0. The check at the end counts on it to tell
            ' whether any real boring was added.
            P3.Borings.Add(New Boring(False, False))
            Dim groupedLayers = d.GeologyLayers.GroupBy(Function(o) o.LocationId)
            refCoordinate = 0
            ' A non-numeric Reference leaves the coordinate at 0.
            If d.ProjectInfo.Reference <> "" Then Double.TryParse(d.ProjectInfo.Reference, refCoordinate)
            Dim i = -1
            For Each l In groupedLayers
                Dim oid = l.Key
                i = i + 1
                Try
                    ' Layers with a blank or missing LocationId share one group, and that group is
                    ' skipped.
                    If String.IsNullOrWhiteSpace(oid) Then Continue For
                    Dim NewBoring = New Boring(False, False)
                    NewBoring.Name = oid
                    NewBoring.MyLayers.RemoveAt(1)
                    NewBoring.X = 0
                    NewBoring.Y = 0
                    NewBoring.Z = refCoordinate
                    Dim sortedLayers As List(Of GeologyLayer) = l.OrderBy(Function(o) o.TopDepth).ToList()
                    'we need to add first layer before second layer first by ascending TopDepth
                    For Each oLayer As GeologyLayer In sortedLayers
                        Dim iSoil As Integer = Soil.returnIndexFromName(P3.Soils, oLayer.GeologyCode, oLayer.Description)
                        If iSoil >= 0 Then
                            Dim newLayer As New SoilLayer
                            ' The elevation equals the reference minus the top depth, so a
                            ' reference of 50 and a depth of 2.5 give 47.5. A missing depth counts
                            ' as 0.
                            newLayer.EL = refCoordinate - oLayer.TopDepth.GetValueOrDefault(0)
                            newLayer.LayerIndx = iSoil
                            ' OCR is clamped to at least 1 before Ko is derived from it.
                            newLayer.OCR = Math.Max(1.0, P3.Soils(iSoil).OCR)
                            newLayer.Ko = Ko_nOCR(P3.Soils(iSoil), newLayer.OCR)
                            NewBoring.MyLayers.Add(newLayer)

                        End If
                    Next
                    If NewBoring.MyLayers.Count > 1 Then
                        NewBoring.MyLayers(0).EL = NewBoring.MyLayers(1).EL
                        ' Runs when the earlier parse left the reference at 0 and the top layer
                        ' sits at 0. The Reference text is converted again with Visual Basic's
                        ' implicit conversion and added to every layer. If that conversion fails,
                        ' the elevations are left as they are.
                        If NewBoring.MyLayers(1).EL = 0 AndAlso refCoordinate = 0 Then
                            If d.ProjectInfo.Reference <> "" Then
                                Try
                                    Dim r As Double = d.ProjectInfo.Reference
                                    For Each o As SoilLayer In NewBoring.MyLayers
                                        o.EL = o.EL + r
                                    Next
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                        P3.Borings.Add(NewBoring)

                    End If
                Catch ex As Exception
                    i = i
                End Try
            Next
            ' Adds a default single-layer boring at elevation 0 when no location produced layers.
            ' That layer points to soil index 1.
            If P3.Borings.Count = 1 Then
                Dim nSoil As New Boring(False, False)
                Dim nLayers As New SoilLayer
                nLayers.EL = 0
                nLayers.LayerIndx = 1
                nLayers.Ko = 0.5
                nLayers.OCR = 1
                nSoil.MyLayers.Add(nLayers)
                P3.Borings.Add(nSoil)
            End If
            ' Names are shortened only after every lookup by name above is done, so those lookups
            ' matched the full names.
            MODsoils.Soil.SimplifyLongSoilNames(P3.Soils)

        End Sub

    End Class

End Module

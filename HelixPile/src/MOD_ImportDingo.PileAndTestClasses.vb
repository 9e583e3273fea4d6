' Plain record classes hold pile definitions, bored and driven installation details, pile test
' headers and static and cyclic load readings, and extend the triaxial test record with strength,
' pressure and specimen fields. Numeric fields are nullable, so a value that was never set stays
' Nothing and is not confused with zero. The importer class adds helpers that group geology layers
' and SPT results into per-location lists ordered by depth, and a helper that fills a
' SoilProperties object from a parsed file's Atterberg and triaxial data.
Imports DataTable = System.Data.DataTable

Partial Module MOD_ImportDingo

    Partial Public Class DingoTriaxialTest
        ''' <summary>
        ''' Double? lets a test with no recorded strength keep Nothing instead of reporting 0.
        ''' </summary>
        Public Property UndrainedShearStrength As Double?
        Public Property CellPressure As Double?
        Public Property SpecimenDiameter As Double?
        Public Property TestType As String
        Public Property Remarks As String
    End Class

    ''' <summary>
    ''' Length, GroundLevel and BaseLevel are stored independently; nothing here checks that they
    ''' agree with each other.
    ''' </summary>
    Public Class DingoPile
        Public Property Id As String
        Public Property Material As String
        Public Property InstallationMethod As String
        Public Property Length As Double?
        Public Property GroundLevel As Double?
        Public Property BaseLevel As Double?
        Public Property ShaftCircumference As Double?
        Public Property ShaftArea As Double?
        Public Property BaseArea As Double?
        Public Property Shape As String
        Public Property Dimension As Double?
        Public Property BaseDimension As Double?
        Public Property CasingDepth As Double?
        Public Property CasingType As String
        Public Property WallThickness As Double?
        Public Property Purpose As String
        Public Property DesignLoad As Double?
        Public Property SupportFluid As String
        Public Property Remarks As String
        Public Property ConcreteStrengthClass As String
        Public Property ConcreteDesignClass As String
    End Class

    Public Class DingoBoredPileDetail
        Public Property PileId As String
        ''' <summary>
        ''' Installation times are kept as raw strings and are not parsed or validated here.
        ''' </summary>
        Public Property StartTime As String
        Public Property ShaftBoredTime As String
        Public Property BaseBoredTime As String
        Public Property ConcretedTime As String
        Public Property Diameter As Double?
        Public Property Remarks As String
        Public Property GroutDetails As String
    End Class

    Public Class DingoDrivenPileDetail
        Public Property PileId As String
        Public Property PreboreTime As String
        Public Property DrivingTime As String
        Public Property InstallationRate As Double?
        Public Property CastTime As String
        ''' <summary>
        ''' Blows is a nullable whole-number count, unlike the other numeric fields, which are
        ''' Double?.
        ''' </summary>
        Public Property Blows As Integer?
        Public Property Penetration As Double?
        Public Property ShoeDetails As String
        Public Property GroutDetails As String
        Public Property Remarks As String
    End Class

    Public Class DingoPileTest
        Public Property PileId As String
        Public Property TestId As String
        Public Property LoadingType As String
        Public Property TimeFromInstall As String
        Public Property TestRate As Double?
        Public Property Remarks As String
    End Class

    ''' <summary>
    ''' Each instance is one reading of a static test, with up to three extra load cells (2 to 4),
    ''' each carrying its own depth text, load and settlement.
    ''' </summary>
    Public Class DingoStaticLoadTestResult
        Public Property PileId As String
        Public Property TestId As String
        Public Property Load As Double?
        Public Property Settlement As Double?
        Public Property Time As Double?
        Public Property LoadCell2Depth As String
        Public Property LoadCell2Load As Double?
        Public Property LoadCell2Settlement As Double?
        Public Property LoadCell3Depth As String
        Public Property LoadCell3Load As Double?
        Public Property LoadCell3Settlement As Double?
        Public Property LoadCell4Depth As String
        Public Property LoadCell4Load As Double?
        Public Property LoadCell4Settlement As Double?
        Public Property Description As String
    End Class

    ''' <summary>
    ''' CycleNumber identifies which loading cycle a reading belongs to, so several rows share one
    ''' PileId and TestId.
    ''' </summary>
    Public Class DingoCyclicLoadTestResult
        Public Property PileId As String
        Public Property TestId As String
        Public Property CycleNumber As Integer?
        Public Property Load As Double?
        Public Property Settlement As Double?
        Public Property Time As Double?
        Public Property Remarks As String
    End Class

    Partial Public Class BoringLogImporter
        ''' <summary>
        ''' Each BoringLogImporter gets its own DingoImporter, created when the importer is
        ''' constructed.
        ''' </summary>
        Private ReadOnly importer As New DingoImporter()

        ''' <summary>
        ''' Layers whose LocationId is Nothing or empty are dropped, since they cannot be keyed; the
        ''' rest are grouped by exact, case-sensitive id.
        ''' </summary>
        Private Function OrganizeGeologyByLocation(geologyLayers As List(Of GeologyLayer)) As Dictionary(Of String, List(Of GeologyLayer))
            Dim locationMap As New Dictionary(Of String, List(Of GeologyLayer))

            For Each layer In geologyLayers
                If Not String.IsNullOrEmpty(layer.LocationId) Then
                    If Not locationMap.ContainsKey(layer.LocationId) Then
                        locationMap(layer.LocationId) = New List(Of GeologyLayer)
                    End If
                    locationMap(layer.LocationId).Add(layer)
                End If
            Next

            ' Sort each location's layers by depth
            For Each location In locationMap.Keys.ToList()
                ' Keys were copied with ToList so the loop walks a snapshot while values are
                ' reassigned. OrderBy is stable, so layers at L1 with TopDepth 5, 0, 2 become 0,
                ' 2, 5, and equal depths keep their input order.
                locationMap(location) = locationMap(location).OrderBy(Function(l) l.TopDepth).ToList()
            Next

            Return locationMap
        End Function

        ''' <summary>
        ''' Same grouping as for geology layers: tests with no LocationId are skipped, and each
        ''' location's list is ordered by Depth.
        ''' </summary>
        Private Function OrganizeSPTByLocation(sptResults As List(Of DingoSPTResult)) As Dictionary(Of String, List(Of DingoSPTResult))
            Dim locationMap As New Dictionary(Of String, List(Of DingoSPTResult))

            For Each sptTest In sptResults
                If Not String.IsNullOrEmpty(sptTest.LocationId) Then
                    If Not locationMap.ContainsKey(sptTest.LocationId) Then
                        locationMap(sptTest.LocationId) = New List(Of DingoSPTResult)
                    End If
                    locationMap(sptTest.LocationId).Add(sptTest)
                End If
            Next

            ' Sort each location's tests by depth
            For Each location In locationMap.Keys.ToList()
                ' For example, SPT depths 4.5, 1.5, 3.0 at one borehole come out as 1.5, 3.0, 4.5,
                ' with ties kept in their original order.
                locationMap(location) = locationMap(location).OrderBy(Function(s) s.Depth).ToList()
            Next

            Return locationMap
        End Function

        ''' <summary>
        ''' Both collections are grouped by location through their own helpers and returned together
        ''' in one new SoilProperties object.
        ''' </summary>
        Private Function ExtractSoilProperties(dingoFile As DingoFile) As SoilProperties
            Return New SoilProperties With {
        .AtterbergLimits = OrganizeAtterbergLimitsByLocation(dingoFile.AtterbergLimits),
        .TriaxialTests = OrganizeTriaxialTestsByLocation(dingoFile.TriaxialTests)
    }
        End Function

    End Class

End Module

' Filters the lateral load-test records by dropping empty slots and entries whose name marks them
' as merged and deleted, then copies the survivors, in their original order, into the given
' Project3D_Deep object. The module also defines plain data-holder classes for the extracted FHWA
' records, with one container class gathering the project info, foundations, load tests, CPT and
' SPT points, soil layers and borings. Nullable properties keep a missing value separate from
' zero. Progress and errors are written to the console, not thrown.
Partial Module MOD_ImportFHWAdatabase


    ''' <summary>
    ''' Clean up lateral load tests: keep only non-deleted records
    ''' </summary>
    Private Sub CleanupLateralLoadTests(ByVal indexMapping As Dictionary(Of Integer, Integer), ByRef P3 As Project3D_Deep)
        ' Clean up lateral load tests - keep only non-deleted records
        Try
            ' With no source records the method returns at once, so P3.LoadTestRecordsLat is left
            ' as it was instead of being set to an empty array.
            If LoadTestRecordsLat() Is Nothing OrElse LoadTestRecordsLat.Length = 0 Then
                Return
            End If

            ' Survivors are collected here first, so their new indices are simply their positions
            ' in this list.
            Dim newRecords As New List(Of LoadTest)

            ' The name test upper-cases the name before matching, so any letter case of "merged -
            ' deleted" counts as deleted.
            For i As Integer = 0 To LoadTestRecordsLat.GetUpperBound(0)
                ' Skip null records and deleted records
                If LoadTestRecordsLat(i) Is Nothing OrElse
                   LoadTestRecordsLat(i).Name.ToUpper.Contains("MERGED - DELETED") Then
                    If LoadTestRecordsLat(i) IsNot Nothing Then
                        Console.WriteLine($"Deleting lateral load test {i}: {LoadTestRecordsLat(i).Name}")
                    End If
                Else
                    ' Keep this record
                    newRecords.Add(LoadTestRecordsLat(i))
                    ' The logged mapping shows old to new positions: with four records where index
                    ' 1 is deleted and index 2 is Nothing, the lines read 0 -> 0 and 3 -> 1.
                    Console.WriteLine($"Keeping lateral load test {i} -> {newRecords.Count - 1}: {LoadTestRecordsLat(i).Name}")
                End If
            Next

            ' Update the array
            If newRecords.Count > 0 Then
                ' A VB array bound is the upper index, not the length, so Count - 1 gives exactly
                ' Count slots, and two survivors make an array with indices 0 and 1.
                P3.LoadTestRecordsLat = New LoadTest(newRecords.Count - 1) {}
                For i As Integer = 0 To newRecords.Count - 1
                    P3.LoadTestRecordsLat(i) = newRecords(i)
                Next
            Else
                ' When every record is removed, the target gets an empty array rather than
                ' Nothing.
                P3.LoadTestRecordsLat = New LoadTest() {}
            End If

            Console.WriteLine($"Lateral load tests: reduced to {newRecords.Count} records")

        Catch ex As Exception
            ' The target array is assigned only after the scan, so an exception during the scan,
            ' such as a record whose Name is Nothing, is logged here and leaves
            ' P3.LoadTestRecordsLat unchanged.
            Console.WriteLine($"Error cleaning up lateral load tests: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Container class to hold all extracted FHWA data
    ''' </summary>
    Public Class FHWAProjectData
        ''' <summary>
        ''' Each property starts as a new instance, so a fresh container never holds Nothing and
        ''' callers can add to its lists straight away.
        ''' </summary>
        Public Property ProjectInfo As New FHWAProjectInfo
        Public Property DeepFoundations As New List(Of FHWAFoundation)
        Public Property LoadTests As New List(Of FHWALoadTest)
        Public Property CPTData As New List(Of FHWACPTPoint)
        Public Property SPTData As New List(Of FHWASPTPoint)
        Public Property SoilLayers As New List(Of FHWASoilLayer)
        Public Property ExplorationSoilLayers As New List(Of FHWAExplorationSoilLayer)
        Public Property Borings As New List(Of FHWABoring)
    End Class

    ''' <summary>
    ''' fhwa_pdb_project table mapping
    ''' </summary>
    Public Class FHWAProjectInfo
        Public Property ProjectKey As Integer
        Public Property ProjectName As String
        Public Property Description As String
        Public Property Location As String
        Public Property Engineer As String
        Public Property DateCreated As Date?
        Public Property GroundWaterLevel As Double?
        Public Property ReferenceElevation As Double?
        Public Property UnitSystem As Integer
        Public Property Owner As String
        Public Property Latitude As String
        Public Property Longitude As String
        Public Property GeneralSoilDescription As String
        Public Property MyAddress As String
        Public Property MyCity As String
        Public Property MyState As String
        Public Property MyCountry As String
        Public Property MyYear As String
        Public Property County As String
        Public Property StateCode As String
        Public Property CountryCode As String
        Public Property DataSourceCompany As String
        Public Property GeotechnicalConsultant As String
        Public Property GeneralContractor As String
        Public Property ProjectID As String
        Public Property Title As String
    End Class

    ''' <summary>
    ''' fhwa_foundation_foundation table mapping
    ''' </summary>
    Public Class FHWAFoundation
        ''' <summary>
        ''' FoundationKey and ProjectKey tie each foundation to its project, and load tests point
        ''' back to a foundation through FoundationKey.
        ''' </summary>
        Public Property FoundationKey As Integer
        Public Property ProjectKey As Integer
        Public Property PileDesignation As String
        Public Property PileType As String
        Public Property ConstructionMethod As String
        Public Property Length As Double?
        Public Property EmbeddedLength As Double?
        Public Property Diameter As Double?
        Public Property GroundElevation As Double?
        Public Property TipElevation As Double?
        Public Property InstallDate As Date?
        Public Property Latitude As Double?
        Public Property Longitude As Double?
        Public Property Remarks As String
        Public Property ConcreteStrength As String
        Public Property SteelGrade As String
        Public Property PileTypeDescription As String
        Public Property ConstructionMethodDescription As String
        Public Property TipTreatmentDescription As String
        Public Property GeometryCode As String
        Public Property TipTreatmentCode As String
        Public Property BottomCleanOutMethod As String
        Public Property BottomCleanOutDescription As String
        Public Property PermanentCasedLength As Double?
        Public Property InstallationSubcontractor As String
        Public Property StepTaperDiameter As Double?
        Public Property StepTaperGauge As Double?
        Public Property StepTaperConcreteFilledYN As String
        Public Property StepTaperSurfaceArea As Double?
        Public Property StepTaperCrossSectionArea As Double?
        Public Property StepTaperMomentInertia As Double?
        Public Property StepTaperModulus As Double?
        ''' <summary>
        ''' The dictionary starts empty and maps a property name to a value of any type.
        ''' </summary>
        Public Property SectionProperties As New Dictionary(Of String, Object)
    End Class

    ''' <summary>
    ''' fhwa_foundation_loadtest table mapping
    ''' </summary>
    Partial Public Class FHWALoadTest
        ''' <summary>
        ''' LoadTestKey identifies the test, and FoundationKey names the foundation it was run on.
        ''' </summary>
        Public Property LoadTestKey As Integer
        Public Property FoundationKey As Integer
        Public Property TestDate As Date?
        Public Property TestType As String
        Public Property LoadDirection As String

        ''' <summary>
        ''' LoadSteps starts as an empty list, so steps can be appended without a check for Nothing.
        ''' </summary>
        Public Sub New()
            LoadSteps = New List(Of FHWALoadTestStep)
        End Sub
    End Class

End Module

' Plain data classes that hold records imported from the FHWA database: load tests with their load
' steps, CPT and SPT readings, soil layers, borings, interpreted layers per exploration, and
' assignments that pair an exploration with a boring or CPT. Apart from the unit converter, these
' types only carry values between the import code and its callers. Nullable members let a missing
' reading stay absent rather than become zero. The converter's shared constructor fills its lookup
' tables once, before any shared member is first used.
Imports System.Data.SqlClient

Partial Module MOD_ImportFHWAdatabase

    Partial Public Class FHWALoadTest
        ''' <summary>
        ''' Nullable, so a test with no recorded peak keeps Nothing instead of reporting 0.
        ''' </summary>
        Public Property MaxLoad As Double?
        Public Property MaxDisplacement As Double?
        Public Property TestProcedure As String
        Public Property Contractor As String
        ''' <summary>
        ''' This declaration gives the list no initializer, so it is Nothing until some code assigns
        ''' a list.
        ''' </summary>
        Public Property LoadSteps As List(Of FHWALoadTestStep)
    End Class

    ''' <summary>
    ''' Load and Displacement are not nullable, so an unset step reads 0 for both, while Time stays
    ''' Nothing when unknown.
    ''' </summary>
    Public Class FHWALoadTestStep
        Public Property StepNumber As Integer
        Public Property Load As Double
        Public Property Displacement As Double
        Public Property Time As Double?
    End Class

    ''' <summary>
    ''' ProjectKey and ExplorationName tie each reading to its project and sounding.
    ''' </summary>
    Public Class FHWACPTPoint
        Public Property CPTKey As Integer
        Public Property ExplorationName As String
        Public Property Depth As Double
        Public Property ConeResistance As Double?
        Public Property SleeveFriction As Double?
        Public Property PorePressure As Double?
        Public Property CorrectedQT As Double?
        Public Property FrictionRatio As Double?
        Public Property SoilType As String
        Public Property ProjectKey As Integer
    End Class

    ''' <summary>
    ''' SPTValue and RQD are not nullable and default to 0, unlike the three blow counts, which stay
    ''' Nothing when absent.
    ''' </summary>
    Public Class FHWASPTPoint
        Public Property SPTKey As Integer
        Public Property ExplorationName As String
        Public Property Depth As Double
        Public Property SPTValue As Integer
        Public Property BlowCount1 As Integer?
        Public Property BlowCount2 As Integer?
        Public Property BlowCount3 As Integer?
        Public Property ProjectKey As Integer
        Public Property RQD As Double
    End Class

    Public Class FHWASoilLayer
        Public Property LayerKey As Integer
        Public Property FoundationKey As Integer
        Public Property DepthToBottom As Double
        Public Property PrimarySoilDescriptionCode As String
        Public Property SoilDescription As String
        Public Property USCSCode As String
        Public Property UnitWeight As Double?
        Public Property FrictionAngle As Double?
        Public Property Cohesion As Double?
        Public Property UndrainedShearStrength As Double?
    End Class

    ''' <summary>
    ''' Location, elevation, final depth and water level are all nullable.
    ''' </summary>
    Public Class FHWABoring
        Public Property BoringKey As Integer
        Public Property ProjectKey As Integer
        Public Property BoringName As String
        Public Property Easting As Double?
        Public Property Northing As Double?
        Public Property GroundElevation As Double?
        Public Property FinalDepth As Double?
        Public Property WaterLevel As Double?
    End Class

    ''' <summary>
    ''' Keyed by ExplorationName and ProjectKey rather than an integer key, so layers join to
    ''' explorations by name within a project.
    ''' </summary>
    Public Class FHWAExplorationSoilLayer
        Public Property ExplorationName As String
        Public Property ProjectKey As Integer
        Public Property DepthToBottom As Double

        ' Soil Classification
        Public Property USCSCode As String
        Public Property ASTMCode As String
        Public Property PrimarySoilDescriptionCode As String
        Public Property SecondarySoilDescriptionCode As String
        Public Property PlasticityDescriptionCode As String
        Public Property LayerDescription As String
        Public Property GeologicUnit As String

        ' Interpreted Properties to be transferred
        Public Property BlowCountInterpreted As Integer?
        Public Property BlowIncrement As Double?
        Public Property CohesionInterpreted As Double?
        Public Property FrictionAngleInterpreted As Double?
        Public Property CptqcInterpreted As Double?
        Public Property CptfsInterpreted As Double?
        Public Property UnitWeightInterpreted As Double?
        Public Property ShearVelocityInterpreted As Double?
        Public Property YoungsModulusInterpreted As Double?
        Public Property ShearModulusInterpreted As Double?
        Public Property KoInterpreted As Double?
        Public Property OCRInterpreted As Double?
        Public Property WaterContentInterpreted As Double?
        Public Property LLInterpreted As Double?
        Public Property PLInterpreted As Double?
        Public Property PIInterpreted As Double?
        Public Property RQDInterpreted As Double?
    End Class

    ''' <summary>
    ''' Uses public fields rather than properties. Distance is Nothing when no distance applies.
    ''' </summary>
    Public Class FHWAExplorationAssignment
        Public ExplorationName As String
        Public ExplorationType As String
        Public Distance As Double?
        Public IsManualAssignment As Boolean
        ''' <summary>
        ''' Both indexes start at -1, so an entry with no match can't be mistaken for index 0.
        ''' </summary>
        Public BoringIndex As Integer = -1
        Public CPTIndex As Integer = -1
    End Class
    Partial Public Class FHWAUnitConverter
        ' Conversion factors to SI units
        Private Shared ConversionToSI As Dictionary(Of String, Double)
        ''' <summary>
        ''' Maps a string key to a unit name.
        ''' </summary>
        Private Shared TargetUnits As Dictionary(Of String, String)
        Private Shared FHWAFieldUnits As Dictionary(Of String, FHWAFieldUnit)

        ''' <summary>
        ''' Runs once, before the first access to any shared member. The conversion dictionaries are
        ''' filled before the field units.
        ''' </summary>
        Shared Sub New()
            InitializeConversionDictionaries()
            InitializeFHWAFieldUnits()
        End Sub

    End Class

End Module

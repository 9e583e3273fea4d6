' Holds the values of one PILOT pile load test as settable auto-properties, with no logic of its
' own, so whatever fills an instance decides what each field holds. Values are kept in mixed
' types: most measurements and capacities are String, some are Double or Integer, dates are
' nullable Date, yes/no flags are Boolean, and three lists carry repeating child rows. The types
' matter when reading a record back. String and Date? properties can be Nothing to mark an absent
' value. Double, Integer and Boolean properties start at 0 or False, so an unset field looks the
' same as a real zero or false.
Partial Module MOD_ImportPILOTdatabase

    Partial Public Class PILOTLoadTestRecord

        Public Property LabNumber As String

        Public Property Contractor As String

        Public Property ProjectNumber As String

        Public Property DesignNumber As String

        Public Property County As String

        Public Property Township As String

        Public Property Section As String

        Public Property PileLocation As String

        Public Property TestedBy As String

        ''' <summary>
        ''' Being Date?, the test and report dates stay Nothing when no date was set, instead of
        ''' falling back to Date.MinValue as a plain Date would.
        ''' </summary>
        Public Property DateTested As Date?

        Public Property DateReported As Date?

        Public Property PileType As String

        Public Property DateDriven As Date?

        ''' <summary>
        ''' Pile length, area and weight are kept as String, so they hold text exactly as assigned;
        ''' callers must parse them before doing arithmetic.
        ''' </summary>
        Public Property PileLength As String

        Public Property PileCrossSectionalArea As String

        Public Property WeightOfPile As String

        ''' <summary>
        ''' As a Double this defaults to 0, so a record with no embedded length reads the same as
        ''' one with a measured length of zero.
        ''' </summary>
        Public Property EmbeddedPileLength As Double

        Public Property PileToeElevation As String

        Public Property HammerType As String

        Public Property InitialBoredHoleDepth As Double

        ''' <summary>
        ''' An Integer cannot hold a fraction: assigning 2.5 through Option Strict Off conversion
        ''' rounds to 2 by banker's rounding, and 3.5 rounds to 4.
        ''' </summary>
        Public Property EffectiveWeightOfHammer As Integer

        Public Property WeightOfCap As String

        Public Property WeightOfAnvil As String

        Public Property HammerStroke As Double

        Public Property HammerEnergy As String

        Public Property NumberOfHammerBlowsPerFootOfPilePenetration As Double

        ''' <summary>
        ''' DesignLoad and DavissonPileCapacity further down are also Integer, so the same
        ''' whole-number rounding and zero default apply to them.
        ''' </summary>
        Public Property DesignLoad As Integer

        Public Property MaximumAppliedLoad As Double

        Public Property HighestGaugeReading As Double

        Public Property ReboundTimeDuration As String

        Public Property ReboundGaugeReading As String

        Public Property DavissonPileCapacity As Integer

        Public Property StaticLoadTestRemarks As String

        Public Property FormulaBearing As String

        Public Property BlueBookCapacity As String

        Public Property SPTCapacity As String

        Public Property AlphaCapacity As String

        Public Property BetaCapacity As String

        Public Property NordlandCapacity As String

        Public Property WEAPCapacity As String

        Public Property WEAPQuakeShaft As String

        Public Property WEAPQuakeTip As String

        Public Property WEAPDampingShaft As String

        Public Property WEAPDampingTip As String

        Public Property PDACapacity As String

        Public Property PDACaseDamping As String

        Public Property CAPWAPCapacity As String

        Public Property SmithDampingFactorShaft As String

        Public Property SmithDampingFactorToe As String

        Public Property QuakeShaft As String

        Public Property QuakeToe As String

        Public Property CaseDampingFactorShaft As String

        Public Property CaseDampingFactorToe As String

        Public Property ENRCapacity As String

        Public Property ModifiedENRCapacity As String

        Public Property GatesCapacity As String

        Public Property FHWAModifiedGatesCapacity As String

        Public Property JanbuCapacity As String

        Public Property PCUBCCapacity As String

        Public Property WSDOTCapacity As String

        ''' <summary>
        ''' Defaults to False, so an unset flag is treated the same as no PDA monitoring.
        ''' </summary>
        Public Property PDAMonitoring As Boolean

        ''' <summary>
        ''' Each capacity from the end of driving and from the restrikes is text paired with a
        ''' nullable timestamp. There are six restrike slots, so a seventh restrike has no place in
        ''' this record.
        ''' </summary>
        Public Property EODCapacity As String

        Public Property EODDateTime As Date?

        Public Property CapacityAfter1stRestrike As String

        Public Property FirstRestrikeDateTime As Date?

        Public Property CapacityAfter2ndRestrike As String

        Public Property SecondRestrikeDateTime As Date?

        Public Property CapacityAfter3rdRestrike As String

        Public Property ThirdRestrikeDateTime As Date?

        Public Property CapacityAfter4thRestrike As String

        Public Property FourthRestrikeDateTime As Date?

        Public Property CapacityAfter5thRestrike As String

        Public Property FifthRestrikeDateTime As Date?

        Public Property CapacityAfter6thRestrike As String

        Public Property SixthRestrikeDateTime As Date?

        Public Property TestSiteSoilClassification As String

        Public Property TotalSoilProfileThickness As String

        Public Property TotalSkinFriction As String

        Public Property TheoreticalEndBearing As String

        Public Property TheoreticalPileCapacity As String

        ''' <summary>
        ''' As a Double this starts at 0 when unset. Dividing by it then gives Infinity or NaN
        ''' rather than raising an error.
        ''' </summary>
        Public Property FactorOfSafety As Double

        Public Property WaterTableLocation As String

        Public Property TotalNumberOfBoreholes As String

        Public Property BoreholesWithSPTData As String

        Public Property BoreholeAtTestPileLocation As Boolean

        Public Property BoreholeNumbersAtTestPileLocation As String

        Public Property SPTAtTestPileLocation As String

        Public Property CPTTest As Boolean

        Public Property BST As Boolean

        Public Property PressureCells As Boolean

        Public Property PressureCellData As String

        Public Property ConePenetrationTestCPTData As String

        Public Property BoreholeShearTestBSTData As String

        Public Property NumberOfPressureCellsUsed As String

        Public Property DepthsOfPressureCells As String

        Public Property NumberOfBSTs As String

        Public Property DepthsOfBSTs As String

        Public Property NumberOfPorePressureDissipationTests As String

        Public Property NumberOfCPTSoundings As String

        Public Property RecordComplete As Boolean

        Public Property RecordComments As String

        Public Property LoadTestReliabilityClassification As Boolean

        Public Property UsableStaticTest As Boolean

        Public Property UsableDynamicTest As Boolean

        ''' <summary>
        ''' The six attachment slots are fixed String fields rather than a list. Unused ones stay
        ''' Nothing.
        ''' </summary>
        Public Property Attachment1 As String

        Public Property Attachment2 As String

        Public Property Attachment3 As String

        Public Property Attachment4 As String

        Public Property Attachment5 As String

        Public Property Attachment6 As String

        ''' <summary>
        ''' None of the three lists is created here, so each is Nothing until assigned. Callers must
        ''' check for Nothing before looping over the child rows or adding to them.
        ''' </summary>
        Public Property StaticLoadTestResults As List(Of StaticLoadTestResult)

        Public Property AverageSoilProfile As List(Of AverageSoilProfileLayer)

        Public Property BoreholeSPTInformation As List(Of BoreholeSPTInfo)

    End Class

End Module

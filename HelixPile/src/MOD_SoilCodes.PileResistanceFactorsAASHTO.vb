' Keeps tables of pile resistance factors and EC7 partial factors for the pile design code. A
' Pile_ResistaceFactorsAASHTO object holds a list of rows, each with tip, side, uplift and
' group-uplift factors, and the preset Set… routines fill that list with the row layout for driven
' piles, drilled shafts or micropiles. The Return_… lookups turn a soil class and pile type into a
' row index and read a factor, so they only work after the matching preset (or an XML read) has
' built enough rows. WriteToXML and ReadFromXML save and restore the rows, and AdjustFactors
' scales them all in place. The EC7 classes hold partial factors that callers pick by type codes.
Option Explicit On

Imports System.Xml

Partial Module MOD_SoilCodes
    Public Class Pile_ResistaceFactorsAASHTO 'AASHTO

        Public name As String
        ''' <summary>
        ''' Defaults to driven. Only SetAASHTO_DrivenPile, SetAASHTO_DrilledPile, the CALTRANS
        ''' variant and SetAASHTO_Micropile assign it; the 2012 and Canadian presets leave it as it
        ''' was. The Return_ lookups take the pile type as an argument instead of reading this
        ''' field, and the field is not written to XML.
        ''' </summary>
        Public PileType As Integer = TYPE_DRIVEN ' 0 = Driven 1=Drilled   One of the constants we list next:
        Public Const TYPE_DRIVEN As Integer = 0
        Public Const TYPE_DRILLED As Integer = 1
        Public Const TYPE_MICROPILE = 2


        ''' <summary>
        ''' Row indices for the seven-row driven layout built by the driven presets, and the keys of
        ''' ReturnDescriptionDriven. The values repeat across the drilled and micropile families, so
        ''' an index only has meaning together with the layout currently held in Sets.
        ''' </summary>
        Public Const TYPE_DRIVE_AASHTO_Clay_AlphaMethod = 0
        Public Const TYPE_DRIVE_AASHTO_Clay_BetaMethod = 1
        Public Const TYPE_DRIVE_AASHTO_Clay_LamdaMethod = 2
        Public Const TYPE_DRIVE_AASHTO_Sand_NorlundMethod = 3
        Public Const TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod = 4
        Public Const TYPE_DRIVE_AASHTO_CPT_Method = 5
        Public Const TYPE_DRIVE_AASHTO_ROCK = 6
        Public Const TYPE_DRIVE_Block_Clay = 0

        ''' <summary>
        ''' Same numbers as the driven compression constants above, so each uplift method labels the
        ''' same row. For example, UpResist of row 0 is the alpha-method uplift factor, stored next
        ''' to its side and tip factors.
        ''' </summary>
        Public Const TYPE_DRIVE_Uplift_Single_AlphaMethod = 0
        Public Const TYPE_DRIVE_Uplift_Single_BetaMethod = 1
        Public Const TYPE_DRIVE_Uplift_Single_LamdaMethod = 2
        Public Const TYPE_DRIVE_Uplift_Single_Norlund = 3
        Public Const TYPE_DRIVE_Uplift_Single_SPT = 4
        Public Const TYPE_DRIVE_Uplift_Single_CPT = 5
        Public Const TYPE_DRIVE_Uplift_Single_StaticLoad = 6

        ''' <summary>
        ''' Rows 0 to 3 are the four-row drilled layout. No preset creates rows 4 and 5; those two
        ''' codes are used here only by ReturnDescriptionDrilledShafts.
        ''' </summary>
        Public Const TYPE_DRILL_AASHTO_Sand = 0
        Public Const TYPE_DRILL_AASHTO_Clay = 1
        Public Const TYPE_DRILL_AASHTO_IGM = 2
        Public Const TYPE_DRILL_AASHTO_Rock = 3
        Public Const TYPE_DRILL_TEST_COMP = 4
        Public Const TYPE_DRILL_TEST_UPLIFT = 5


        ''' <summary>
        ''' Rows of the two-row micropile layout: 0 for bonds in soil, 1 for bonds in rock.
        ''' </summary>
        Public Const TYPE_MICROPILE_AASHTO_Soil_BOND = 0
        Public Const TYPE_MICROPILE_AASHTO_Rock_BOND = 1

        ''' <summary>
        ''' One factor row per method or soil case. Which constant family indexes it depends on
        ''' which preset or XML read filled it last.
        ''' </summary>
        Public Sets As List(Of Pile_ResistaceFactorsAASHTO_SET)

        ''' <summary>
        ''' Starts with an empty list, so any lookup will fail until a preset or ReadFromXML adds
        ''' rows.
        ''' </summary>
        Sub New()
            Sets = New List(Of Pile_ResistaceFactorsAASHTO_SET)
        End Sub

        Public Sub New(ByVal n As Integer)
            Sets = New List(Of Pile_ResistaceFactorsAASHTO_SET)
            RedimensionAll(n)
        End Sub

        ''' <summary>
        ''' n is the highest index, not the count, so n = 6 gives seven rows (0 to 6) and n = -1
        ''' gives none. Every call discards the old rows, and every new row has all four factors at
        ''' 0.
        ''' </summary>
        Sub RedimensionAll(ByRef n As Integer)
            Sets.Clear()
            For i = 0 To n
                Sets.Add(New Pile_ResistaceFactorsAASHTO_SET)

            Next
        End Sub

        ''' <summary>
        ''' Because P2 is ByRef, the caller's variable is pointed at a new clone; the object it
        ''' referred to before is left unchanged.
        ''' </summary>
        Sub CopyTo(ByRef P2 As Pile_ResistaceFactorsAASHTO)
            P2 = Me.Clone
        End Sub
        ''' <summary>
        ''' Builds a new instance and appends a separate clone of each row, so scaling the copy with
        ''' AdjustFactors leaves this table's factors unchanged.
        ''' </summary>
        Function Clone() As Pile_ResistaceFactorsAASHTO
            Dim P As New Pile_ResistaceFactorsAASHTO
            For Each s In Sets
                P.Sets.Add(s.Clone)
            Next
            Return P
        End Function

        ''' <summary>
        ''' Turns a micropile row index into a display label. Any other value, including codes from
        ''' the driven or drilled families, gives "N/A".
        ''' </summary>
        Shared Function ReturnDescriptionMicropile(ByVal myVal As Integer) As String
            Select Case myVal
                Case TYPE_MICROPILE_AASHTO_Soil_BOND
                    Return "Soil bonds"
                Case TYPE_MICROPILE_AASHTO_Rock_BOND
                    Return "Rock bonds"
                Case Else
                    Return "N/A"
            End Select

        End Function
        ''' <summary>
        ''' Labels keyed by the driven row constants. Because the numbers overlap with the other
        ''' families, the caller has to choose the description function that matches the pile type.
        ''' </summary>
        Shared Function ReturnDescriptionDriven(ByRef MyVal As Integer) As String
            Select Case MyVal
                Case TYPE_DRIVE_AASHTO_Clay_AlphaMethod
                    Return "Driven clay-alpha method"
                Case TYPE_DRIVE_AASHTO_Clay_BetaMethod
                    Return "Driven clay-beta method"
                Case TYPE_DRIVE_AASHTO_Clay_LamdaMethod
                    Return "Driven clay-lamda method"
                Case TYPE_DRIVE_AASHTO_Sand_NorlundMethod
                    Return "Driven sand norlund"
                Case TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod
                    Return "Driven sand SPT-Meyerhoff"
                Case TYPE_DRIVE_AASHTO_CPT_Method
                    Return "Driven CPT method "
                Case TYPE_DRIVE_AASHTO_ROCK
                    Return "Driven rock"
                Case Else
                    Return "N/A"
            End Select
        End Function
        Shared Function ReturnDescriptionDrivenUplift(ByRef MyVal As Integer) As String
            Select Case MyVal
                Case TYPE_DRIVE_Uplift_Single_AlphaMethod
                    Return "Driven uplift clay-alpha"
                Case TYPE_DRIVE_Uplift_Single_BetaMethod
                    Return "Driven uplift clay-beta"
                Case TYPE_DRIVE_Uplift_Single_LamdaMethod
                    Return "Driven uplift clay-lamda"
                Case TYPE_DRIVE_Uplift_Single_Norlund
                    Return "Driven uplift Norlund"
                Case TYPE_DRIVE_Uplift_Single_SPT
                    Return "Driven uplift SPT"
                Case TYPE_DRIVE_Uplift_Single_CPT
                    Return "Driven uplift CPT"
                Case TYPE_DRIVE_Uplift_Single_StaticLoad
                    Return "Uplift single static load"
                Case Else
                    Return "N/A"
            End Select
        End Function

        ''' <summary>
        ''' Covers the four drilled rows plus the two test codes, which no preset builds a row for.
        ''' </summary>
        Shared Function ReturnDescriptionDrilledShafts(ByRef MyVAL As Integer) As String
            Select Case MyVAL
                Case TYPE_DRILL_AASHTO_Sand ' soil that classifies as sand
                    Return "Drilled sand"
                Case TYPE_DRILL_AASHTO_Clay ' soil that classifies as clay
                    Return "Drilled clay"
                Case TYPE_DRILL_AASHTO_IGM ' intermediate geomaterials
                    Return "Drilled IGM"
                Case TYPE_DRILL_AASHTO_Rock
                    Return "Drilled rock"
                Case TYPE_DRILL_TEST_COMP
                    Return "Drilled test compression"
                Case TYPE_DRILL_TEST_UPLIFT
                    Return "Drilled test uplift"
                Case Else
                    Return "N/A"
            End Select
        End Function

        ' more info on the various bearing models: https://www.sciencedirect.com/topics/engineering/bearing-capacity
        Sub SetAASHTO_DrivenPile()
            ' Builds seven rows and writes compression factors first, then uplift factors into the
            ' same rows. UpGroupResist is never assigned here, so it stays 0 in every row.
            PileType = TYPE_DRIVEN
            RedimensionAll(6)
            Dim i As Integer
            i = 0 ' Clay-alpha
            Sets(i).SideResist = 0.35
            ' For the six soil methods the tip factor copies the side factor just written, so one
            ' number covers both.
            Sets(i).TipResist = Sets(i).SideResist

            i = 1 ' Clay-beta
            Sets(i).SideResist = 0.25
            Sets(i).TipResist = Sets(i).SideResist

            i = 2 ' Clay lamda
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = Sets(i).SideResist

            i = 3 ' Sand Norlund
            Sets(i).SideResist = 0.45
            Sets(i).TipResist = Sets(i).SideResist

            i = 4 ' Sand SPT
            Sets(i).SideResist = 0.3
            Sets(i).TipResist = Sets(i).SideResist

            i = 5 ' Sand CPT
            Sets(i).SideResist = 0.5
            Sets(i).TipResist = Sets(i).SideResist

            i = 6 ' Rock
            ' The rock row has no side factor; only its tip factor is non-zero.
            Sets(i).SideResist = 0.0
            Sets(i).TipResist = 0.5

            ' Single uplift load
            ' ======================
            i = 0
            ' This second pass fills UpResist in the rows built above, using the same indices, so
            ' it relies on RedimensionAll(6) having run first.
            Sets(i).UpResist = 0.25 ' Clay-alpha

            i = 1
            Sets(i).UpResist = 0.2 ' Clay-beta

            i = 2
            Sets(i).UpResist = 0.3 ' Clay lamda

            i = 3
            Sets(i).UpResist = 0.35 ' Sand Norlund

            i = 4
            Sets(i).UpResist = 0.25 ' Sand SPT

            i = 5
            Sets(i).UpResist = 0.4 ' Sand CPT

            i = 6
            Sets(i).UpResist = 0.6 ' Rock
        End Sub

        Sub SetAASHTO_DrilledPile()
            ' Four rows, indices 0 to 3, matching the TYPE_DRILL constants.
            RedimensionAll(3)
            PileType = TYPE_DRILLED
            ' clay
            Dim I As Integer = 1
            Sets(i).SideResist = 0.45
            Sets(i).TipResist = 0.4
            Sets(i).UpResist = 0.35
            Sets(i).UpGroupResist = 0.45

            'sand
            I = 0
            Sets(i).SideResist = 0.55
            Sets(i).TipResist = 0.5
            Sets(i).UpResist = 0.45
            Sets(i).UpGroupResist = 0.45

            'IGM
            I = 2
            Sets(i).SideResist = 0.6
            Sets(i).TipResist = 0.55
            Sets(i).UpResist = 0.4
            Sets(i).UpGroupResist = 0.45
            'rock
            I = 3
            Sets(i).SideResist = 0.5
            Sets(i).TipResist = 0.5
            Sets(i).UpResist = 0.4
            Sets(i).UpGroupResist = 0.45
        End Sub
        ''' <summary>
        ''' Same four-row layout and the same index order as SetAASHTO_DrilledPile. It differs in
        ''' the clay side, tip and uplift factors and in the sand and IGM side factors, so the
        ''' Return_ lookups need no change when switching between the two.
        ''' </summary>
        Sub SetAASHTO_DrilledPile_CALTRANS_2019_AMENDMENTS()
            RedimensionAll(3)
            PileType = TYPE_DRILLED
            ' clay
            Dim I As Integer = 1
            Sets(i).SideResist = 0.5
            Sets(i).TipResist = 0.5
            Sets(i).UpResist = 0.3
            Sets(i).UpGroupResist = 0.45

            'sand
            I = 0
            Sets(i).SideResist = 0.5
            Sets(i).TipResist = 0.5
            Sets(i).UpResist = 0.45
            Sets(i).UpGroupResist = 0.45

            'IGM
            I = 2
            Sets(i).SideResist = 0.5
            Sets(i).TipResist = 0.55
            Sets(i).UpResist = 0.4
            Sets(i).UpGroupResist = 0.45
            'rock
            I = 3
            Sets(i).SideResist = 0.5
            Sets(i).TipResist = 0.5
            Sets(i).UpResist = 0.4
            Sets(i).UpGroupResist = 0.45
        End Sub


        ''' <summary>
        ''' Two rows: soil bond (0), whose tip factor is 0, and rock bond (1), which carries a tip
        ''' factor.
        ''' </summary>
        Sub SetAASHTO_Micropile()
            PileType = TYPE_MICROPILE
            RedimensionAll(1)
            Dim i = 0
            Sets(i).SideResist = 0.55
            Sets(i).TipResist = 0.0
            Sets(i).UpResist = 0.55
            Sets(i).UpGroupResist = 0.5

            i = 1
            Sets(i).SideResist = 0.55
            Sets(i).TipResist = 0.5
            Sets(i).UpResist = 0.55
            Sets(i).UpGroupResist = 0.5

        End Sub

        ''' <summary>
        ''' Computes r = Su / Su_lt, where Su_lt depends only on the unit system. The result is 0.55
        ''' up to r = 1.5, then falls by 0.1 per unit of r until r = 2.5, giving a range of 0.45 to
        ''' 0.55. Example: Su = 4.24 with Su_lt = 2.12 gives r = 2.0, so 0.55 - 0.1 * 0.5 = 0.50. Su
        ''' = 10.6 gives r = 5, which is capped at 2.5, so the result is 0.45.
        ''' </summary>
        Function AASHTO_Return_alpha_Su_Drilled(ByRef Su As Double, ByRef MyI As ProjectInformation) As Double
            Dim Su_lt As Double = 2.12
            ' Unit systems numbered 2 and above switch the divisor, so Su has to be given in the
            ' units of the selected system.
            If MyI.UnitSystem >= 2 Then Su_lt = 100.0
            If Su / Su_lt <= 1.5 Then Return 0.55
            Return (0.55 - 0.1 * (Math.Min(Su / Su_lt, 2.5) - 1.5))
        End Function


        ''' <summary>
        ''' Chooses a row from the pile type and soil class, then returns its side factor. The row
        ''' must exist in Sets: driven rock reads row 6, which exists only after a seven-row layout,
        ''' so calling with a driven type while Sets holds the four-row drilled layout throws.
        ''' </summary>
        Function Return_SideResist(ByRef sSoilType As Integer, ByRef Pile_type As Integer, ByRef FRSideShearMethod As Integer) As Double


            ' A Pile_type outside the three constants matches no Case, and the function ends
            ' without a Return, so it yields 0.
            Select Case Pile_type
                Case TYPE_DRIVEN ' soil classifications
                    Select Case sSoilType
                        Case SoilProp.SoilClassChoices.clay
                            Return SideResist(TYPE_DRIVE_AASHTO_Clay_AlphaMethod)
                        Case SoilProp.SoilClassChoices.rock
                            Return SideResist(TYPE_DRIVE_AASHTO_ROCK)
                        Case Else
                            ' Driven soils that are neither clay nor rock use the Norlund row (3)
                            ' when the side-shear method code is 4, and the clay-beta row (1) for
                            ' every other code.
                            If FRSideShearMethod = 4 Then 'KOLIAS
                                Return SideResist(TYPE_DRIVE_AASHTO_Sand_NorlundMethod)
                            Else
                                Return SideResist(TYPE_DRIVE_AASHTO_Clay_BetaMethod)
                            End If
                    End Select
                ' otherCohesive is read from the IGM row. Every soil class not listed here falls
                ' back to the sand row.
                Case TYPE_DRILLED ' soil classification
                    Select Case sSoilType
                        Case SoilProp.SoilClassChoices.rock
                            Return SideResist(TYPE_DRILL_AASHTO_Rock)
                        Case SoilProp.SoilClassChoices.clay
                            Return SideResist(TYPE_DRILL_AASHTO_Clay)
                        Case SoilProp.SoilClassChoices.otherCohesive
                            Return SideResist(TYPE_DRILL_AASHTO_IGM)
                        Case Else
                            Return SideResist(TYPE_DRILL_AASHTO_Sand)
                    End Select
                ' Only rock uses the rock-bond row; every other soil class uses the soil-bond row.
                Case TYPE_MICROPILE
                    Select Case sSoilType
                        Case SoilProp.SoilClassChoices.rock
                            Return SideResist(TYPE_MICROPILE_AASHTO_Rock_BOND)
                        Case Else
                            Return SideResist(TYPE_MICROPILE_AASHTO_Soil_BOND)
                    End Select
            End Select
        End Function
        ''' <summary>
        ''' Same row choice as Return_SideResist, but it reads UpResist. An unmatched pile type
        ''' likewise yields 0.
        ''' </summary>
        Function Return_SideResistUplift(ByRef sSoilType As Integer, ByRef Pile_type As Integer, ByRef FRSideShearMethod As Integer) As Double


            Select Case Pile_type
                Case TYPE_DRIVEN ' soil classifications
                    Select Case sSoilType
                        Case SoilProp.SoilClassChoices.clay
                            Return UpResist(TYPE_DRIVE_AASHTO_Clay_AlphaMethod)
                        Case SoilProp.SoilClassChoices.rock
                            ' Driven piles in rock get 0 here whatever the rock row's UpResist
                            ' holds.
                            Return 0.0
                        Case Else
                            If FRSideShearMethod = 4 Then ' kolias
                                Return UpResist(TYPE_DRIVE_AASHTO_Sand_NorlundMethod)
                            Else
                                Return UpResist(TYPE_DRIVE_AASHTO_Clay_BetaMethod)
                            End If
                    End Select
                Case TYPE_DRILLED ' soil classification
                    Select Case sSoilType
                        Case SoilProp.SoilClassChoices.rock
                            Return UpResist(TYPE_DRILL_AASHTO_Rock)
                        Case SoilProp.SoilClassChoices.clay
                            Return UpResist(TYPE_DRILL_AASHTO_Clay)
                        Case SoilProp.SoilClassChoices.otherCohesive
                            Return UpResist(TYPE_DRILL_AASHTO_IGM)
                        Case Else
                            Return UpResist(TYPE_DRILL_AASHTO_Sand)
                    End Select
                Case TYPE_MICROPILE
                    Select Case sSoilType
                        Case SoilProp.SoilClassChoices.rock
                            Return UpResist(TYPE_MICROPILE_AASHTO_Rock_BOND)
                        Case Else
                            Return UpResist(TYPE_MICROPILE_AASHTO_Soil_BOND)
                    End Select
            End Select
        End Function

        ''' <summary>
        ''' Has no side-shear method argument, so driven soils that are neither clay nor rock always
        ''' read the Norlund row (3), even where Return_SideResist would pick the beta row.
        ''' </summary>
        Function Return_TipResist(ByRef sSoilType As Integer, ByRef Pile_type As Integer) As Double


            Select Case Pile_type
                Case TYPE_DRIVEN
                    Select Case sSoilType
                        Case SoilProp.SoilClassChoices.clay
                            Return TipResist(TYPE_DRIVE_AASHTO_Clay_AlphaMethod)
                        Case SoilProp.SoilClassChoices.rock
                            Return TipResist(TYPE_DRIVE_AASHTO_ROCK)
                        Case Else
                            Return TipResist(TYPE_DRIVE_AASHTO_Sand_NorlundMethod)
                    End Select

                Case TYPE_DRILLED
                    Select Case sSoilType
                        Case SoilProp.SoilClassChoices.rock
                            Return TipResist(TYPE_DRILL_AASHTO_Rock)
                        Case SoilProp.SoilClassChoices.clay
                            Return TipResist(TYPE_DRILL_AASHTO_Clay)
                        Case SoilProp.SoilClassChoices.otherCohesive
                            Return TipResist(TYPE_DRILL_AASHTO_IGM)
                        Case Else
                            Return TipResist(TYPE_DRILL_AASHTO_Sand)
                    End Select
                Case TYPE_MICROPILE
                    Select Case sSoilType
                        Case SoilProp.SoilClassChoices.rock
                            Return TipResist(TYPE_MICROPILE_AASHTO_Rock_BOND)
                        Case Else
                            Return TipResist(TYPE_MICROPILE_AASHTO_Soil_BOND)
                    End Select
            End Select

        End Function

        ''' <summary>
        ''' Same driven values as SetAASHTO_DrivenPile, indexed by the named constants, but it
        ''' leaves PileType unchanged.
        ''' </summary>
        Sub SetAASHTO_DrivenPile_2012()
            RedimensionAll(6)
            Dim i As Integer
            i = TYPE_DRIVE_AASHTO_Clay_AlphaMethod
            Sets(i).SideResist = 0.35
            ' Reads back the side factor just stored through the SideResist accessor, so the side
            ' assignment must stay above the tip assignment. Swapping the two lines would copy the
            ' fresh row's 0.
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_Clay_BetaMethod
            Sets(i).SideResist = 0.25
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_Clay_LamdaMethod
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = SideResist(i)


            i = TYPE_DRIVE_AASHTO_Sand_NorlundMethod
            Sets(i).SideResist = 0.45
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod
            Sets(i).SideResist = 0.3
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_CPT_Method
            Sets(i).SideResist = 0.5
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_ROCK
            Sets(i).SideResist = 0.0
            Sets(i).TipResist = 0.5

            ' Single uplift load
            ' ======================

            i = TYPE_DRIVE_AASHTO_Clay_AlphaMethod
            Sets(i).UpResist = 0.25
            i = TYPE_DRIVE_AASHTO_Clay_BetaMethod
            Sets(i).UpResist = 0.2
            i = TYPE_DRIVE_AASHTO_Clay_LamdaMethod
            Sets(i).UpResist = 0.3
            i = TYPE_DRIVE_AASHTO_Sand_NorlundMethod
            Sets(i).UpResist = 0.35
            i = TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod
            Sets(i).UpResist = 0.25
            i = TYPE_DRIVE_AASHTO_CPT_Method
            Sets(i).UpResist = 0.4
            i = TYPE_DRIVE_AASHTO_ROCK
            Sets(i).UpResist = 0.6
        End Sub

        ''' <summary>
        ''' Four-row drilled layout that leaves PileType unchanged. UpGroupResist is assigned only
        ''' for clay and sand, so the IGM and rock rows keep the 0 given by RedimensionAll.
        ''' </summary>
        Sub SetAASHTO_DrilledPile_2012()
            RedimensionAll(3)
            Dim I As Integer = TYPE_DRILL_AASHTO_Clay ' clay
            Sets(i).SideResist = 0.45
            Sets(i).TipResist = 0.4
            Sets(i).UpResist = 0.35
            Sets(i).UpGroupResist = 0.45

            I = TYPE_DRILL_AASHTO_Sand ' sand
            Sets(i).SideResist = 0.55
            Sets(i).TipResist = 0.5
            Sets(i).UpResist = 0.45
            Sets(i).UpGroupResist = 0.45

            I = TYPE_DRILL_AASHTO_IGM ' IGM
            Sets(i).SideResist = 0.6
            Sets(i).TipResist = 0.55
            Sets(i).UpResist = 0.4

            I = TYPE_DRILL_AASHTO_Rock  '  rock
            Sets(i).SideResist = 0.55
            Sets(i).TipResist = 0.5
            Sets(i).UpResist = 0.4

        End Sub

        ''' <summary>
        ''' Same values as SetAASHTO_Micropile, but PileType is not touched.
        ''' </summary>
        Sub SetAASHTO_Micropile_2012()
            RedimensionAll(1)
            Dim i = TYPE_MICROPILE_AASHTO_Soil_BOND
            Sets(i).SideResist = 0.55
            Sets(i).TipResist = 0.0
            Sets(i).UpResist = 0.55
            Sets(i).UpGroupResist = 0.5

            i = TYPE_MICROPILE_AASHTO_Rock_BOND
            Sets(i).SideResist = 0.55
            Sets(i).TipResist = 0.5
            Sets(i).UpResist = 0.55
            Sets(i).UpGroupResist = 0.5

        End Sub
        ''' <summary>
        ''' Uses the seven-row driven layout with side and tip 0.4 for every soil method and uplift
        ''' 0.3. The rock row has tip 0.4 and uplift 0.4. PileType is left unchanged.
        ''' </summary>
        Sub SetCanadian_Driven_NBCC2005()
            RedimensionAll(6)
            Dim i As Integer
            i = TYPE_DRIVE_AASHTO_Clay_AlphaMethod
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_Clay_BetaMethod
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_Clay_LamdaMethod
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = SideResist(i)


            i = TYPE_DRIVE_AASHTO_Sand_NorlundMethod
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_CPT_Method
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = SideResist(i)

            i = TYPE_DRIVE_AASHTO_ROCK
            Sets(i).SideResist = 0.0
            Sets(i).TipResist = 0.4

            ' Single uplift load
            ' ======================
            'Citation: pg 43  of 2014 Canadian foundation engineering manual.

            i = TYPE_DRIVE_AASHTO_Clay_AlphaMethod
            Sets(i).UpResist = 0.3

            i = TYPE_DRIVE_AASHTO_Clay_BetaMethod
            Sets(i).UpResist = 0.3

            i = TYPE_DRIVE_AASHTO_Clay_LamdaMethod
            Sets(i).UpResist = 0.3

            i = TYPE_DRIVE_AASHTO_Sand_NorlundMethod
            Sets(i).UpResist = 0.3

            i = TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod
            Sets(i).UpResist = 0.3

            i = TYPE_DRIVE_AASHTO_CPT_Method
            Sets(i).UpResist = 0.3

            i = TYPE_DRIVE_AASHTO_ROCK
            Sets(i).UpResist = 0.4
        End Sub

        ''' <summary>
        ''' Side and tip are 0.4 and uplift is 0.3 in all four rows. Group uplift is 0.4 for clay
        ''' and 0.3 for sand, and stays 0 for IGM and rock because it is not assigned.
        ''' </summary>
        Sub SetCanadian_DrilledPile_NBCC2005()
            RedimensionAll(3)
            'according to the 2014 canadian foundation engineering manual pg 42

            Dim I As Integer = TYPE_DRILL_AASHTO_Clay ' clay
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = 0.4 'Qp
            Sets(i).UpResist = 0.3 'Tu
            Sets(i).UpGroupResist = 0.4 'Tug   

            I = TYPE_DRILL_AASHTO_Sand ' sand
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = 0.4
            Sets(i).UpResist = 0.3
            Sets(i).UpGroupResist = 0.3

            I = TYPE_DRILL_AASHTO_IGM ' IGM
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = 0.4
            Sets(i).UpResist = 0.3

            I = TYPE_DRILL_AASHTO_Rock  '  rock
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = 0.4
            Sets(i).UpResist = 0.3

        End Sub


        ''' <summary>
        ''' Two micropile rows. The soil-bond tip factor is 0, and only the rock-bond row carries a
        ''' tip factor.
        ''' </summary>
        Sub SetCANADIAN_Micropile_NBCC2005()
            RedimensionAll(1)
            Dim i = TYPE_MICROPILE_AASHTO_Soil_BOND
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = 0.0
            Sets(i).UpResist = 0.3
            Sets(i).UpGroupResist = 0.3

            i = TYPE_MICROPILE_AASHTO_Rock_BOND
            Sets(i).SideResist = 0.4
            Sets(i).TipResist = 0.4
            Sets(i).UpResist = 0.3
            Sets(i).UpGroupResist = 0.3
        End Sub


        ''' <summary>
        ''' Writes one PileResistanceFactors element: its ID attribute, the name, the highest row
        ''' index, then one ResistanceFactors child per row holding its four factors. ReadFromXML
        ''' expects this element order.
        ''' </summary>
        Sub WriteToXML(ByRef x As XmlWriter, Optional ByRef ID As String = "ALL")

            x.WriteStartElement("PileResistanceFactors")
            x.WriteAttributeString("ID", ID)

            Dim ntot As Integer = -1
            ' A missing list is written as -1 with no rows, which ReadFromXML treats as no resize.
            If Sets IsNot Nothing Then ntot = Sets.Count - 1
            x.WriteElementString("Name", name)

            ' This is Count - 1, not the count. Seven rows write 6, and ReadFromXML passes it to
            ' RedimensionAll, which rebuilds seven rows.
            x.WriteElementString("Combinations", ntot)
            If ntot >= 0 Then
                For i = 0 To ntot
                    x.WriteStartElement("ResistanceFactors")
                    x.WriteAttributeString("ID", i)

                    ' The factors are converted to text implicitly, and ReadFromXML converts them
                    ' back implicitly.
                    x.WriteElementString("TipResist", TipResist(i))
                    x.WriteElementString("SideResist", SideResist(i))
                    x.WriteElementString("UpResist", UpResist(i))
                    x.WriteElementString("UpGroupResist", UpGroupResist(i))
                    x.WriteEndElement()

                Next
            End If

            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Rebuilds Sets from an element written by WriteToXML. It relies on Combinations coming
        ''' before the ResistanceFactors children, because a later Combinations would clear the rows
        ''' already read. PileType is not restored.
        ''' </summary>
        Sub ReadFromXML(ByRef XL As XmlNode)
            Dim i As Integer

            ' Starts empty, so an element with no Combinations and no rows leaves no rows.
            Sets.Clear()
            For Each x As XmlNode In XL.ChildNodes
                Select Case x.LocalName
                    Case "Name"
                        name = x.InnerText
                    Case "Combinations"
                        Dim n As Integer
                        n = x.InnerText
                        If n >= 0 Then
                            ' Creates n + 1 blank rows, ready for the IDs 0 to n that follow.
                            ' Negative counts skip this and leave the list empty.
                            RedimensionAll(n)
                        End If

                    Case "ResistanceFactors"
                        ' Appends at most one blank row per element, so without a prior
                        ' Combinations the IDs must arrive as 0, 1, 2… in order. A gap, such as ID
                        ' 2 arriving while only one row exists, leaves the index out of range
                        ' below.
                        If Sets.Count <= CInt(x.Attributes("ID").Value) Then Sets.Add(New Pile_ResistaceFactorsAASHTO_SET)
                        For Each z As XmlNode In x.ChildNodes
                            i = x.Attributes("ID").Value
                            Select Case z.LocalName
                                Case "TipResist"
                                    ' The inner text is converted to Double implicitly, so text
                                    ' that is not a number throws.
                                    Sets(i).TipResist = z.InnerText
                                Case "SideResist"
                                    Sets(i).SideResist = z.InnerText
                                Case "UpResist"
                                    Sets(i).UpResist = z.InnerText
                                Case "UpGroupResist"
                                    Sets(i).UpGroupResist = z.InnerText
                                Case Else
                            End Select
                        Next
                    Case Else
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Scales every table in the list by the same factor. A Nothing list is ignored.
        ''' </summary>
        Shared Sub AdjustListFactors(ByRef L As List(Of Pile_ResistaceFactorsAASHTO), ByRef phi As Double)

            If L Is Nothing Then Exit Sub

            For i = 0 To L.Count - 1
                L(i).AdjustFactors(phi)
            Next
        End Sub
        ''' <summary>
        ''' Multiplies all four factors of every row in place. The effect compounds: 0.45 scaled by
        ''' 0.9 becomes 0.405, and a second call makes it 0.3645, so callers should apply a factor
        ''' only once or work on a Clone.
        ''' </summary>
        Sub AdjustFactors(ByRef phi As Double)
            For Each S In Sets
                S.MultiplyBy(phi)
            Next
        End Sub
        ''' <summary>
        ''' Direct row reads used by the lookups, the 2012 and Canadian presets and WriteToXML. An
        ''' index outside 0 to Count - 1 throws from the list indexer.
        ''' </summary>
        Function TipResist(ByVal n As Integer) As Double
            Return Sets(n).TipResist
        End Function
        Function SideResist(ByVal n As Integer) As Double
            Return Sets(n).SideResist
        End Function
        Function UpResist(ByVal n As Integer) As Double
            Return Sets(n).UpResist
        End Function
        Function UpGroupResist(ByVal n As Integer) As Double
            Return Sets(n).UpGroupResist
        End Function

    End Class

    ''' <summary>
    ''' One row of factors: tip, side, single uplift and group uplift. All four start at 0.
    ''' </summary>
    Public Class Pile_ResistaceFactorsAASHTO_SET
        Public TipResist, SideResist, UpResist, UpGroupResist As Double

        ''' <summary>
        ''' MemberwiseClone is enough for a full copy here, because every field is a Double.
        ''' </summary>
        Function Clone() As Pile_ResistaceFactorsAASHTO_SET
            Dim N As New Pile_ResistaceFactorsAASHTO_SET
            Return MemberwiseClone()
        End Function
        ''' <summary>
        ''' Scales all four factors together, including a 0, which stays 0.
        ''' </summary>
        Sub MultiplyBy(ByRef m As Double)
            TipResist *= m
            SideResist *= m

            UpResist *= m
            UpGroupResist *= m
        End Sub
    End Class
    ''' <summary>
    ''' EC7 2023 factors 12.3, 12.4, 12.5 & 12.6
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EC7_GammaRD_Piles
        ''' <summary>
        ''' Editable factors with default values. ReturnGroundModelTypeFactor picks one of these
        ''' four by the Ground_ codes below.
        ''' </summary>
        Public GroundModel_UltimateLoadTests As Double = 1.15
        Public GroundModel_ExtensiveExp As Double = 1.3
        Public GroundModel_ServiceLoadTest As Double = 1.35
        Public GroundModel_NoLoadTestsComp As Double = 1.55
        Public Const Ground_UltimateLoadTests As Integer = 0
        Public Const Ground_ExtensiveExp As Integer = 1
        Public Const Ground_ServiceLoadTest As Integer = 3
        ''' <summary>
        ''' The codes do not follow field order: service load test is 3, and 2 (no load tests) has
        ''' no Case of its own but reaches the default through Case Else.
        ''' </summary>
        Public Const Ground_NoLoadTests As Integer = 2
        Public ModelPile_Menard_Comp As Double = 1.15
        Public ModelPile_CPT_Comp As Double = 1.15
        Public ModelPile_SoilProp_Comp As Double = 1.2
        Public ModelPile_Menard_Tension As Double = 1.4
        Public ModelPile_CPT_Tension As Double = 1.1
        Public ModelPile_SoilProp_Tension As Double = 1.2
        ''' <summary>
        ''' Codes for ReturnModelPileTypeFactor: soil properties 0, CPT 1, Menard 2.
        ''' </summary>
        Public Const Model_SoilProp As Integer = 0
        Public Const Model_Menard As Integer = 2
        Public Const Model_CPT As Integer = 1


        Public ModelFactorForUltPileTests As Double = 0.9

        '  Citation: page 351-353, table 12.2, 12.3, 12.4 & 12.5 2023 Eurocode 7
        Function ReturnGammaRD(ByRef UseModelPile As Boolean, ByRef GroundModel As Integer, ByRef ModelPileType As Integer, UseUltLoadTests As Boolean, ByRef IsTension As Boolean) As Double
            ' When UseModelPile is True, the ground-model factor is returned and the pile-type,
            ' ultimate-test and tension arguments are ignored.
            If UseModelPile = True Then Return ReturnGroundModelTypeFactor(GroundModel)


            ' Otherwise the factor comes from the model-pile table, chosen by method and load
            ' direction.
            Return ReturnModelPileTypeFactor(ModelPileType, IsTension, UseUltLoadTests)


        End Function

        Function ReturnGroundModelTypeFactor(ByRef TYPE As Integer) As Double
            Select Case TYPE
                Case Ground_UltimateLoadTests
                    Return GroundModel_UltimateLoadTests
                Case Ground_ExtensiveExp
                    Return GroundModel_ExtensiveExp
                Case Ground_ServiceLoadTest
                    Return GroundModel_ServiceLoadTest
                ' Code 2 and any unknown code return the no-load-test factor.
                Case Else
                    Return GroundModel_NoLoadTestsComp
            End Select
        End Function
        Function ReturnModelPileTypeFactor(ByRef TYPE As Integer, IsTension As Boolean, Optional UltimateTestIsConducted As Boolean = False) As Double
            Dim UltCOEff As Double = 1.0
            ' An ultimate load test scales the chosen factor by 0.9. For example, CPT in tension
            ' becomes 1.1 * 0.9 = 0.99, and Menard in compression becomes 1.15 * 0.9 = 1.035.
            If UltimateTestIsConducted = True Then UltCOEff = 0.9

            Select Case TYPE
                Case Model_Menard
                    If IsTension Then
                        Return ModelPile_Menard_Tension * UltCOEff
                    Else
                        Return ModelPile_Menard_Comp * UltCOEff
                    End If
                Case Model_CPT
                    If IsTension Then
                        Return ModelPile_CPT_Tension * UltCOEff
                    Else
                        Return ModelPile_CPT_Comp * UltCOEff
                    End If
                Case Model_SoilProp
                    If IsTension Then
                        Return ModelPile_SoilProp_Tension * UltCOEff
                    Else
                        Return ModelPile_SoilProp_Comp * UltCOEff
                    End If
                ' Unknown method codes fall back to the soil-property factors, so they never
                ' return 0.
                Case Else
                    If IsTension Then
                        Return ModelPile_SoilProp_Tension * UltCOEff
                    Else
                        Return ModelPile_SoilProp_Comp * UltCOEff
                    End If
            End Select
        End Function
        ''' <summary>
        ''' Every field is a Double and the rest are constants, so MemberwiseClone gives a copy
        ''' whose factors can change independently.
        ''' </summary>
        Function Clone() As EC7_GammaRD_Piles
            Dim P As New EC7_GammaRD_Piles
            Return MemberwiseClone()
        End Function
    End Class

    ' see pg 331 following new EC7 code for definitions of type
    Partial Public Class EC7_PileResistanceFactorSet
        ''' <summary>
        ''' In VB, As New in a multiple declaration gives each of the four names its own new
        ''' PileRComb.
        ''' </summary>
        Public FullDisplacementPiles, PartialDisplacementPiles, ReplacementPiles, OtherPiles As New PileRComb
        ''' <summary>
        ''' Tells which default table was loaded last: GroundModel (0) or ModelType (1). The
        ''' SetDefault routines set it.
        ''' </summary>
        Public Type As Integer = GroundModel
        Public Const GroundModel As Integer = 0
        Public Const ModelType As Integer = 1
        Public Const PILE_TYPE_FULLDISPLACEMENT As Integer = 0
        Public Const PILE_TYPE_PARTIALDISP As Integer = 1
        Public Const PILE_TYPE_REPLACEMENT As Integer = 2
        Public Const PILE_TYPE_OTHER As Integer = 3

        '  Citation: page 351-353, table 12.2, 12.3, 12.4 & 12.5 2023 Eurocode 7
        Public Sub SetDefaultEC7_2023_GroundModel()
            ' Sets Type, then overwrites all four factors in all four pile categories, so no
            ' earlier value survives.
            Type = GroundModel
            FullDisplacementPiles.GammaB = 1.2
            FullDisplacementPiles.GammaS = 1.05
            FullDisplacementPiles.GammaT = 1.1
            FullDisplacementPiles.GammaST = 1.2

            PartialDisplacementPiles.GammaB = 1.3
            PartialDisplacementPiles.GammaS = 1.1
            PartialDisplacementPiles.GammaT = 1.2
            PartialDisplacementPiles.GammaST = 1.25

            ReplacementPiles.GammaB = 1.4
            ReplacementPiles.GammaS = 1.15
            ReplacementPiles.GammaT = 1.3
            ReplacementPiles.GammaST = 1.3

            OtherPiles.GammaB = 1.5
            OtherPiles.GammaS = 1.25
            OtherPiles.GammaT = 1.4
            OtherPiles.GammaST = 1.5
        End Sub
        '  Citation: page 351-353, table 12.2, 12.3, 12.4 & 12.5 2023 Eurocode 7
        Public Sub SetDefaultEC7_2023_ModelPile()

            ' Marks the set as the model-pile table, then overwrites all sixteen factors.
            ' Full-displacement and replacement piles share the same values here.
            Type = ModelType
            FullDisplacementPiles.GammaB = 1.2
            FullDisplacementPiles.GammaS = 1.0
            FullDisplacementPiles.GammaT = 1.1
            FullDisplacementPiles.GammaST = 1.15

            PartialDisplacementPiles.GammaB = 1.2
            PartialDisplacementPiles.GammaS = 1.1
            PartialDisplacementPiles.GammaT = 1.2
            PartialDisplacementPiles.GammaST = 1.15

            ReplacementPiles.GammaB = 1.2
            ReplacementPiles.GammaS = 1.0
            ReplacementPiles.GammaT = 1.1
            ReplacementPiles.GammaST = 1.15

            OtherPiles.GammaB = 1.35
            OtherPiles.GammaS = 1.25
            OtherPiles.GammaT = 1.3
            OtherPiles.GammaST = 1.4
        End Sub

        ''' <summary>
        ''' Returns a MemberwiseClone, a field-by-field copy of this object.
        ''' </summary>
        Function Clone() As EC7_PileResistanceFactorSet
            Dim P As New EC7_PileResistanceFactorSet
            Return MemberwiseClone()
        End Function

    End Class


End Module

' Builds a rock-layer Soil from a rock type number and a strength class from 0 to 4, and supplies
' a display colour for the same type numbers. EstimateRockParameters sets per-type unit weight,
' Poisson ratio, strength model and a set of base values. AssignStrengthParameters then scales
' those bases by the strength class. The caller rounds the result, derives bond and earth-pressure
' coefficients from it and converts from metric units last. GetRockTypeColor is independent of the
' other two methods.
Imports HelixPile.MODprojectInfo

Imports HelixPile.ModMain
Partial Module MODsoils

    Partial Public Class Soil

        '* Оверконсолидация
        ' Боковое сопротивление анкеров


        Public Shared Function EstimateRockParameters(rockType As Integer, strength As Integer, ByRef MyI As ProjectInformation, Optional ByVal PreferredRockStrengthModel As Integer = 0) As Soil

            Dim rock As New Soil(False)
            rock.RockExactType = rockType
            rock.Description = GetRockTypeName(rockType)
            ' This multiplier is applied only to the baseSci argument; every other base value is
            ' passed as a plain number.
            Dim kPa As Double = 20.885

            ' Each Case groups type numbers that share one set of base values; numbers in no group
            ' (for example 10, 11, 13, 17) fall to Case Else.
            Select Case rockType
                Case 1, 22, 23
                    rock.gt = 135
                    rock.v = 0.25
                    rock.RockStrengthModel = 1
                    rock = AssignStrengthParameters(rock, strength, 1.0 * 1000, 2.5 * 1000, 1 * 10 ^ -6, 30, 40, 15 * kPa, 0.7)

                Case 2, 8, 15
                    rock.gt = 170
                    rock.v = 0.22
                    rock.RockStrengthModel = 4
                    ' Example: type 8 with strength 3 gives E = 2500 × 1.5 = 3750, c = 1500, FR =
                    ' 40 + 5 = 45, Kx = Kz = 5e-8, GSI = 55, sci = 25 × 20.885 × 1.5 ≈ 783.19 and
                    ' mi = 0.88.
                    rock = AssignStrengthParameters(rock, strength, 2.5 * 1000, 4 * 1000, 1 * 10 ^ -7, 40, 50, 25 * kPa, 0.8)

                Case 3, 4, 5, 19
                    rock.gt = 130
                    rock.v = 0.3
                    rock.RockStrengthModel = 0
                    rock = AssignStrengthParameters(rock, strength, 0.5 * 1000, 2 * 1000, 1 * 10 ^ -5, 25, 30, 10 * kPa, 0.6)

                Case 7, 20, 21
                    rock.gt = 145
                    rock.v = 0.27
                    rock.RockStrengthModel = 1
                    rock = AssignStrengthParameters(rock, strength, 1.0 * 1000, 3 * 1000, 1 * 10 ^ -6, 35, 45, 18 * kPa, 0.7)

                Case 9, 12, 16, 27, 29
                    rock.gt = 165
                    rock.v = 0.2
                    rock.RockStrengthModel = 4
                    rock = AssignStrengthParameters(rock, strength, 3 * 1000, 5 * 1000, 1 * 10 ^ -7, 45, 60, 30 * kPa, 0.85)

                Case 14, 18, 32, 33, 34
                    rock.gt = 180
                    rock.v = 0.18
                    rock.RockStrengthModel = 1
                    rock = AssignStrengthParameters(rock, strength, 4.0 * 1000, 6 * 1000, 1 * 10 ^ -8, 50, 65, 35 * kPa, 0.9)

                Case 6, 24, 25, 26
                    rock.gt = 160
                    rock.v = 0.23
                    rock.RockStrengthModel = 4
                    rock = AssignStrengthParameters(rock, strength, 2.0 * 1000, 4 * 1000, 1 * 10 ^ -7, 35, 45, 20 * kPa, 0.75)

                Case 35
                    rock.gt = 175
                    rock.v = 0.22
                    rock.RockStrengthModel = 4
                    rock = AssignStrengthParameters(rock, strength, 3.0 * 1000, 4.5 * 1000, 1 * 10 ^ -7, 42, 55, 28 * kPa, 0.85)

                Case 36
                    rock.gt = 140
                    rock.v = 0.22
                    rock.RockStrengthModel = 4
                    rock = AssignStrengthParameters(rock, strength, 1.0 * 1000, 3.5 * 1000, 1 * 10 ^ -7, 30, 40, 15 * kPa, 0.85)

                Case Else
                    ' This replaces the name from GetRockTypeName. RockStrengthModel is not set
                    ' here, so it keeps whatever the constructor gave unless the override below
                    ' applies.
                    rock.Description = "Unknown Rock Type"
                    rock.gt = 140
                    rock.v = 0.18
                    rock = AssignStrengthParameters(rock, strength, 1.0 * 1000, 3 * 1000, 1 * 10 ^ -6, 30, 40, 15 * kPa, 0.7)
            End Select


            ' The optional argument defaults to 0, so the per-type model chosen above is kept only
            ' when the caller passes a negative value; otherwise it is replaced.
            If PreferredRockStrengthModel >= 0 Then
                rock.RockStrengthModel = PreferredRockStrengthModel
            End If

            ' Rounding happens before the copies and coefficients below, so gd, the bond values,
            ' KoNC, KaP and KpP are all computed from the rounded numbers. A negative rockType
            ' skips rounding.
            If rockType >= 0 Then
                rock.E = Math.Round(rock.E, 0)
                rock.c = Math.Round(rock.c, 0)
                rock.FR = Math.Round(rock.FR, 1)
                rock.Bond = Math.Round(rock.Bond, 0)
            End If

            rock.gd = rock.gt
            rock.BondConcreteWalls = rock.Bond
            ' Nails get half the bond and concrete walls the full bond; for example, strength 2
            ' gives Bond 250, so BondNails is 125.
            rock.BondNails = 0.5 * rock.Bond

            rock.nOCR = 1
            ' FR is in degrees and is converted with RAD; for example, FR 30 gives KoNC = 1 − 0.5
            ' = 0.5.
            rock.KoNC = 1 - Math.Sin(RAD(rock.FR))
            rock.KaP = Rankine_Ka(rock.FR, False)
            rock.KpP = Rankine_Kp(rock.FR, False)
            ' The constant-volume coefficients are plain copies of the values just computed, so
            ' they never differ from them.
            rock.KaCV = rock.KaP
            rock.KpCV = rock.KpP

            ' These values are fixed for every rock type and strength class.
            rock.rEur = 2.0
            rock.OCR = 1

            ' Every value above is written in metric units, so this conversion must stay after all
            ' assignments and derivations. Otherwise some fields would be converted and others
            ' not.
            If MyI.UnitSystem <> DataSystem.Metric Then
                Dim unitConvertor As New UnitConversion
                unitConvertor = DetermineUnitConvertor(DataSystem.Metric, MyI.UnitSystem)
                ModifyUnits_Soil(rock, unitConvertor, True)
            End If
            Return rock
        End Function

        ''' <summary>
        ''' Mutates the passed Soil and returns that same object. A strength outside 0–4 matches no
        ''' Case and leaves every field except RockQt as it was.
        ''' </summary>
        Private Shared Function AssignStrengthParameters(rock As Soil, strength As Integer, baseE As Double, maxE As Double, baseK As Double, baseFR As Double,
                                                 baseGSI As Double, baseSci As Double, baseMi As Double) As Soil

            ' RockQt is set to −1 for every strength class, including unmatched ones, because it
            ' is assigned before the Select.
            rock.RockQt = -1
            Select Case strength
                ' Across classes 0 to 4, E is scaled by 0.25, 0.5, 1, 1.5 and 2, and permeability
                ' by 10, 5, 1, 0.5 and 0.1. c, Bond, Dhb, m_HB, s_HB and RQD follow fixed ladders
                ' that ignore the type's bases.
                Case 0 'Low Strength
                    rock.E = baseE * 0.25
                    rock.c = 1.0 * 250
                    ' In the weakest class, FR can fall well below the base; for example, types 3,
                    ' 4, 5 and 19 get 25 − 10 = 15 degrees and GSI 30 − 20 = 10.
                    rock.FR = baseFR - 10
                    rock.Kx = baseK * 10
                    rock.Kz = baseK * 10
                    rock.Bond = 50
                    rock.GSI = baseGSI - 20
                    rock.sci = baseSci * 0.25
                    rock.mi = baseMi * 0.8
                    rock.Dhb = 0.8
                    rock.m_HB = 0.3
                    rock.s_HB = 0.0001
                    rock.RQD = 10
                    ' RockQu always equals sci, because every branch copies it after sci is set.
                    rock.RockQu = rock.sci

                Case 1
                    rock.E = baseE * 0.5
                    rock.c = 1.0 * 500
                    rock.FR = baseFR - 5
                    rock.Kx = baseK * 5
                    rock.Kz = baseK * 5
                    rock.Bond = 100
                    rock.GSI = baseGSI - 10
                    rock.sci = baseSci * 0.5
                    rock.mi = baseMi * 0.9
                    rock.Dhb = 0.6
                    rock.m_HB = 0.5
                    rock.s_HB = 0.001
                    rock.RQD = 30
                    rock.RockQu = rock.sci

                Case 2
                    rock.E = baseE * 1.0
                    rock.c = 1.0 * 1000
                    rock.FR = baseFR
                    rock.Kx = baseK
                    rock.Kz = baseK
                    rock.Bond = 250
                    rock.GSI = baseGSI
                    rock.sci = baseSci
                    rock.mi = baseMi
                    rock.Dhb = 0.4
                    rock.m_HB = 1.0
                    rock.s_HB = 0.005
                    rock.RQD = 50
                    rock.RockQu = rock.sci

                Case 3 'Medium
                    rock.E = baseE * 1.5
                    rock.c = 1.0 * 1500
                    rock.FR = baseFR + 5
                    rock.Kx = baseK * 0.5
                    rock.Kz = baseK * 0.5
                    rock.Bond = 500
                    rock.GSI = baseGSI + 5
                    rock.sci = baseSci * 1.5
                    rock.mi = baseMi * 1.1
                    rock.Dhb = 0.3
                    rock.m_HB = 2.0
                    rock.s_HB = 0.01
                    rock.RQD = 75
                    rock.RockQu = rock.sci

                Case 4 'High Strength
                    rock.E = baseE * 2.0
                    rock.c = 1.0 * 2000
                    rock.FR = baseFR + 10
                    rock.Kx = baseK * 0.1
                    rock.Kz = baseK * 0.1
                    rock.Bond = 1000
                    rock.GSI = baseGSI + 10
                    rock.sci = baseSci * 2.0
                    rock.mi = baseMi * 1.2
                    rock.Dhb = 0.1
                    rock.m_HB = 3.0
                    rock.s_HB = 0.02
                    rock.RQD = 90
                    rock.RockQu = rock.sci

            End Select
            Return rock

        End Function
        ''' <summary>
        ''' Unlike the two Shared methods, this is an instance method. Several types share a colour,
        ''' for example 5, 27 and 35 all give (200,180,160). Types 13, 20–23, 28, 30 and 31 have no
        ''' Case and get the default colour.
        ''' </summary>
        Public Function GetRockTypeColor(rockType As Integer) As Color
            Select Case rockType
                Case 1
                    Return Color.FromArgb(255, 240, 200)
                Case 2
                    Return Color.FromArgb(250, 235, 215)
                Case 3
                    Return Color.FromArgb(220, 200, 170)
                Case 4
                    Return Color.FromArgb(230, 210, 180)
                Case 5
                    Return Color.FromArgb(200, 180, 160)
                Case 6
                    Return Color.FromArgb(190, 170, 140)
                Case 7
                    Return Color.FromArgb(255, 220, 170)
                Case 8
                    Return Color.FromArgb(230, 220, 190)
                Case 9
                    Return Color.FromArgb(210, 190, 160)
                Case 10
                    Return Color.FromArgb(220, 190, 170)
                Case 11
                    Return Color.FromArgb(225, 200, 180)
                Case 12
                    Return Color.FromArgb(255, 210, 180)
                Case 29
                    Return Color.FromArgb(240, 200, 170)
                Case 27
                    Return Color.FromArgb(200, 180, 160)
                Case 14
                    Return Color.FromArgb(220, 190, 180)
                Case 16
                    Return Color.FromArgb(250, 215, 185)
                Case 34
                    Return Color.FromArgb(240, 210, 190)
                Case 18
                    Return Color.FromArgb(235, 215, 190)
                Case 33
                    Return Color.FromArgb(245, 220, 195)
                Case 32
                    Return Color.FromArgb(190, 200, 160)
                Case 15
                    Return Color.FromArgb(235, 215, 185)
                Case 24
                    Return Color.FromArgb(230, 200, 175)
                Case 25
                    Return Color.FromArgb(210, 190, 160)
                Case 26
                    Return Color.FromArgb(225, 200, 170)
                Case 35
                    Return Color.FromArgb(200, 180, 160)
                Case 17
                    Return Color.FromArgb(230, 210, 180)
                Case 19
                    Return Color.FromArgb(220, 200, 170)
                Case 36
                    Return Color.FromArgb(205, 180, 175)
                Case Else ' Default
                    ' Any unlisted number reaches this branch, including negative or out-of-range
                    ' types.
                    Return Color.FromArgb(230, 220, 200)
            End Select
        End Function
    End Class
End Module

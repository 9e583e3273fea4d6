' Estimates settlement damage to building walls and stores the results per construction stage.
' BuildingWallSettlementResults lays points along a wall and keeps one BuildingWallStageSettlement
' per stage, each holding movement arrays sized to those points. PerformDamageAssesment passes a
' stage to BuildingDamageAssessmentMethods.Analyze. Analyze derives strains, distortions and crack
' widths into that stage's Building_SettlementDamage, then grades them by crack width,
' Boscardin-Cording and Burland hogging limits. Points must exist before stages are reset, and
' XfromWall must be filled before assessment because it picks which wall end is IFAR. Stage
' results can be merged into a worst-case record, tabulated, or written to and read from XML.
Imports System.Xml

Module MOD_BuildingDamage

    Public Enable_BuildingDamage As Boolean = True

    ''' <summary>
    ''' Stateless except for MethodUsed, so callers create a fresh instance wherever they need the
    ''' calculations or category text.
    ''' </summary>
    Public Class BuildingDamageAssessmentMethods

        ''' <summary>
        ''' Building type codes passed as BuildingType. They pick the strain branch in
        ''' Boone2001_Methodology, and only type 0 gets Boscardin-Cording and hogging categories.
        ''' </summary>
        Public Const BuildingType_LoadBearingWall As Integer = 0
        Public Const BuildingType_ConcreteFramesInFillWalls As Integer = 1
        Public Const BuildingType_SteelFramesInFillWalls As Integer = 2
        'method analysis parameters
        Public MethodUsed As Integer
        ''' <summary>
        ''' MethodUsed is an Integer field, so it starts at 0, which equals Method_Boone2001.
        ''' Analyze therefore runs the Boone calculation unless MyMethodUsed is changed, and any
        ''' other value skips the strain calculation and only grades what the result object already
        ''' holds.
        ''' </summary>
        Public Const Method_Boone2001 As Integer = 0
        Public HasYlimits As Boolean
        Public YlimitMin As Double
        Public YlimitMax As Double

        'damage categories
        Public Const DAMAGECATEGORY_NEGLIGIBLE As Integer = 0
        ''' <summary>
        ''' Categories rise with severity, so Math.Max over indices keeps the worse one; -1 is used
        ''' throughout to mean "not assessed".
        ''' </summary>
        Public Const DAMAGECATEGORY_VERYSLIGHT As Integer = 1
        Public Const DAMAGECATEGORY_SLIGHT As Integer = 2
        Public Const DAMAGECATEGORY_MODERATE As Integer = 3
        Public Const DAMAGECATEGORY_SEVERE As Integer = 4
        Public Const DAMAGECATEGORY_VERYSEVERE As Integer = 5

        ''' <summary>
        ''' Indexed directly by category number 0 to 5 in ReturnDamageCatDescribe.
        ''' </summary>
        Public DAMAGE_DESCRIBE() As String = {"Negligibe", "Very slight", "Slight", "Moderate", "Severe", "Very severe"}

        'damage assessment methods
        Public Const DAMAGEMETHOD_CRACKWIDTH As Integer = 0
        ''' <summary>
        ''' Codes that may appear in the DAMAGEmethods list; SetDamageCategories ignores any other
        ''' value.
        ''' </summary>
        Public Const DAMAGEMETHOD_BOSCARDIN_CORDING As Integer = 1
        Public Const DAMAGEMETHOD_BURLAND_HOGGING As Integer = 2

        ''' <summary>
        ''' Runs the strain and crack calculation, then grades damage. In PerformDamageAssesment,
        ''' RES is RES_SETL.SettleDamage, so the values Boone2001_Methodology writes to RES are the
        ''' ones SetDamageCategories later reads through RES_SETL.SettleDamage.
        ''' </summary>
        Public Sub Analyze(ByRef MyZ As Double, ByRef Xs() As Double, ByRef DY() As Double, ByRef MyL As Double, ByRef xB1 As Double, ByRef xB2 As Double, ByRef Hfloors As Double, ByRef BuildingType As Integer, ByRef eCrit As Double, ByRef RES As Building_SettlementDamage, ByRef RES_SETL As BuildingWallStageSettlement, ByRef MyI As ProjectInformation, ByRef DAMAGEmethods As List(Of Integer), ByRef MyPT() As NODE)

            Select Case MethodUsed
                Case Is = Method_Boone2001
                    Boone2001_Methodology(MyZ, Xs, DY, MyL, xB1, xB2, Hfloors, BuildingType, eCrit, RES, RES_SETL, MyI, MyPT)
            End Select
            'calcualte the damage level
            RES_SETL.SettleDamage.DamageIndex_BoscardinCording = -1
            ' With a Nothing or empty method list these -1 values stay, and the summary table
            ' shows "N/A" for every category.
            RES_SETL.SettleDamage.DamageIndex_Cr = -1
            RES_SETL.SettleDamage.DamageIndex_Hogging = -1
            RES_SETL.SettleDamage.DamageIndexMax = -1

            If DAMAGEmethods IsNot Nothing Then
                If DAMAGEmethods.Count > 0 Then
                    SetDamageCategories(RES_SETL.SettleDamage, MyI, DAMAGEmethods, BuildingType)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Works only from the stage arrays and the wall length and height. It takes the peak
        ''' horizontal strain, peak vertical movement, end settlements and end horizontal movements.
        ''' It then forms deflection-ratio, bending and angular-distortion strains and a principal
        ''' tensile strain, and converts strains above eCrit into crack widths stored on RES.
        ''' </summary>
        Public Sub Boone2001_Methodology(ByRef MyZ As Double, ByRef Xs() As Double, ByRef DY() As Double, ByRef MyL As Double, ByRef xB1 As Double, ByRef xB2 As Double, ByRef Hfloors As Double, ByRef BuildingType As Integer, ByRef eCrit As Double, ByRef RES As Building_SettlementDamage, ByRef RES_SETL As BuildingWallStageSettlement, ByRef MyI As ProjectInformation, ByRef MyPT() As NODE)
            Dim eH As Double = Array_FindMax(RES_SETL.eH)
            ' Last point index; the two wall ends are index 0 and this index.
            Dim nFarNode As Integer = RES_SETL.MyDZ.GetUpperBound(0)
            Dim IFAR, INEAR As Integer
            IFAR = 0
            INEAR = nFarNode

            Dim D1, D2 As Double
            ' Decides which end is IFAR. By default IFAR is 0. It becomes the last point when that
            ' end has the smaller XfromWall, or, when both ends are about equally far, the larger
            ' settlement. With equal end settlements the XfromWall test alone decides.
            Dim PartFirstLast As Boolean = True
            D1 = RES_SETL.MyDZ(0)
            D2 = RES_SETL.MyDZ(nFarNode)
            If RES_SETL.MyDZ(0) = RES_SETL.MyDZ(nFarNode) Then
                If RES_SETL.XfromWall(nFarNode) < RES_SETL.XfromWall(0) Then
                    PartFirstLast = False
                End If
            ElseIf VAL_IsWithinTolerance(RES_SETL.XfromWall(nFarNode), RES_SETL.XfromWall(0), If(MyI.UnitSystem > 1, 1.5, 4)) Then
                If RES_SETL.MyDZ(0) < RES_SETL.MyDZ(nFarNode) Then
                    PartFirstLast = False
                End If
            ElseIf RES_SETL.XfromWall(nFarNode) < RES_SETL.XfromWall(0) Then
                PartFirstLast = False
            End If

            If Not PartFirstLast Then
                D1 = RES_SETL.MyDZ(nFarNode)
                D2 = RES_SETL.MyDZ(0)
                INEAR = 0
                IFAR = nFarNode
            End If

            ' Ml is the end-to-end settlement slope, and MyLhor = MyL·sqrt(1+Ml²) is the length
            ' along that slope. For example, a 0.03 difference over MyL = 10 gives Ml = 0.003 and
            ' MyLhor ≈ 10.000045. The sign of Ml does not matter here because of Math.Abs.
            Dim Ml As Double = (D2 - D1) / MyL
            Dim MyLhor As Double = MyL / Math.Abs(Math.Cos(Math.Atan(Ml)))

            ' Peak MyDv over the wall drives EpsMax = 4Δ/L and Beta = Δ/L; e.g. Δ = 0.02, MyLhor =
            ' 10 gives EpsMax 0.008 and Beta 0.002.
            Dim DELTAwMIN As Double = Array_FindMax(RES_SETL.MyDv)
            Dim EpsMax As Double = DELTAwMIN * 4 / MyLhor
            RES.Beta = DELTAwMIN / MyLhor
            'angular distortion

            Dim c1 As Double = DELTAwMIN / (1 + 2.88 * Hfloors ^ 2 / (MyLhor ^ 2))
            ' Both terms share the factor 1 + 2.88·H²/L². With H = 5 and L = 10 it is 1.72, so for
            ' Δ = 0.02, c1 ≈ 0.01163 and c2 = 0.008/1.72 ≈ 0.00465, leaving Deflection ≈ 0.00372.
            Dim c2 As Double = EpsMax / (1 + 2.88 * Hfloors ^ 2 / (MyLhor ^ 2))
            Dim Deflection As Double = DELTAwMIN - c1 - c2

            ' Teta is later stored as gammaMax and, for types 0 and 2, halved into Beta_AVE.
            Dim Teta As Double = Math.Atan(Deflection)
            Dim Hawc As Double
            Dim eM As Double
            ' eM stays 0 when Deflection is exactly 0. Continuing the example, Hawc ≈
            ' 10/(2·0.00465) ≈ 1075 and eM = 5/(2·1075) ≈ 0.00233. If c2 is 0, Hawc becomes
            ' Infinity and eM becomes 0.
            If Deflection <> 0 Then
                Hawc = MyLhor / (2 * Math.Sin(Math.Atan(c2)))
                eM = Hfloors / (2 * Hawc)
            End If
            ' tensile strains
            Dim theta As Double = (RES_SETL.MyDH(IFAR) - RES_SETL.MyDH(INEAR)) / MyLhor

            ' Evaluation of tensile strains / cracking (evaluation of deformed beams, literature review)
            'According to Boone's evaluation the criterion of tensile strain, in addition to lateral differential displacement,
            'accounts for angular distortion. The latter's influence is unavoidably significant under the load-bearing walls while being minimal in infill walls having
            'frames made of columns with isolated footings.
            'The tensile strain increment has been accordingly constituted of two components,
            '(1) lateral differential displacement strain component ( et ) not involving the rotation, and (2) angular distortion
            'component ( ep ) involved due to wall being much flexible or compatible with settlement profile having pronounced curvature.
            Dim eP As Double = eM + theta
            ' theta above is the difference in MyDH between IFAR and INEAR over MyLhor. The crack
            ' angle is half of atan(Teta/theta). With theta = 0 and Teta nonzero the ratio is
            ' ±Infinity, giving ±π/4; with both 0 it is NaN, which flows into b and CT.
            Dim CrackAngle As Double = Math.Atan(Teta / theta) / 2
            Dim Beta_AVE As Double
            Dim b As Double
            ' b is the crack length over which excess strain becomes width: the shorter of the
            ' inclined half-length (full length for type 2) and the inclined height. A
            ' BuildingType outside 0 to 2 leaves Beta_AVE and b at 0, so CT becomes 0.
            Select Case BuildingType
                Case Is = BuildingType_LoadBearingWall
                    'tesile strain increment
                    Beta_AVE = Teta / 2
                    b = Math.Min(0.5 * MyLhor / Math.Cos(CrackAngle), Hfloors / Math.Sin(CrackAngle))
                    b = Math.Abs(b)
                Case Is = 1 'BuildingType_ConcreteFramesInFillWalls
                    'tesile strain increment
                    Beta_AVE = 1.5 * (RES_SETL.MyDZ(IFAR) - RES_SETL.MyDZ(INEAR)) / MyL
                    Beta_AVE = Beta_AVE - RES_SETL.g(IFAR)
                    b = Math.Min(0.5 * MyLhor / Math.Cos(CrackAngle), Hfloors / Math.Sin(CrackAngle))
                    b = Math.Abs(b)
                Case Is = 2 'BuildingType_SteelFramesInFillWalls
                    'tesile strain increment
                    Beta_AVE = Teta / 2
                    b = Math.Min(MyLhor / Math.Cos(CrackAngle), Hfloors / Math.Sin(CrackAngle))
                    b = Math.Abs(b)
            End Select

            '  crack strain and crack width up to which the building can be considered as undamaged.
            Dim eT As Double = (eP / 2) + Math.Sqrt((eP / 2) ^ 2 + (Beta_AVE / 2) ^ 2)
            ' eT above is the principal strain from eP and half of Beta_AVE. For example, eP =
            ' Beta_AVE = 0.002 gives 0.001 + sqrt(2e-6) ≈ 0.002414, and it never falls below eP.
            ' Only strain above eCrit makes width; e.g. eP = 0.004, eCrit = 0.003 and MyLhor = 10
            ' give Cp = 0.01.
            Dim Cp As Double = Math.Max(eP - eCrit, 0) * MyLhor
            Dim CT As Double = Math.Max(eT - eCrit, 0) * b

            'Crack width 
            If Double.IsNaN(CT) Then CT = 0
            ' Replaces the NaN that arises when Teta and theta are both 0, so widths and
            ' categories stay numeric.
            If Double.IsNaN(Cp) Then Cp = 0
            RES.eP = eT
            RES.eT = eP
            RES.eH = eH
            RES.gammaAve = Beta_AVE
            RES.gammaMax = Teta
            RES.eM = eM
            ' Only the crack widths are multiplied by MyI.ConvLD; all strains and the eCrit
            ' comparison use the stage arrays' own units.
            RES.Cp = CT * MyI.ConvLD
            RES.Ct = Cp * MyI.ConvLD
            ' The crack-width category reads these two-thirds values, not the full Cp and Ct.
            RES.CrPmax = RES.Cp * 2 / 3
            RES.CrTmax = RES.Ct * 2 / 3
        End Sub

        ''' <summary>
        ''' Resets all indices to -1, then fills one per listed method, so repeated codes just
        ''' recompute the same value. Boscardin-Cording and hogging apply only when LOADBEARTYP is
        ''' the load-bearing type; otherwise they stay -1. DamageIndexMax ends as the worst category
        ''' produced.
        ''' </summary>
        Public Sub SetDamageCategories(ByRef RES_DAM As Building_SettlementDamage, ByRef MyI As ProjectInformation, ByRef LMETHODS As List(Of Integer), Optional ByVal LOADBEARTYP As Integer = BuildingType_LoadBearingWall)
            RES_DAM.DamageIndex_BoscardinCording = -1
            RES_DAM.DamageIndex_Cr = -1
            RES_DAM.DamageIndex_Hogging = -1
            RES_DAM.DamageIndexMax = -1
            If LMETHODS.Count > 0 Then
                For I = 0 To LMETHODS.Count - 1
                    Select Case LMETHODS(I)
                        Case Is = DAMAGEMETHOD_CRACKWIDTH
                            ' Grades the larger of the two reduced crack widths.
                            RES_DAM.DamageIndex_Cr = CrackWidthDamageCategory(Math.Max(RES_DAM.CrPmax, RES_DAM.CrTmax), MyI)
                            RES_DAM.DamageIndexMax = Math.Max(RES_DAM.DamageIndexMax, RES_DAM.DamageIndex_Cr)
                        Case Is = DAMAGEMETHOD_BOSCARDIN_CORDING
                            If LOADBEARTYP = BuildingType_LoadBearingWall Then
                                ' Uses the smaller magnitude of Beta and gammaMax as the angular
                                ' distortion paired with the horizontal strain eH.
                                RES_DAM.DamageIndex_BoscardinCording = DamageCategoryBoscardingCording(RES_DAM.eH, Math.Min(Math.Abs(RES_DAM.Beta), Math.Abs(RES_DAM.gammaMax)))
                                RES_DAM.DamageIndexMax = Math.Max(RES_DAM.DamageIndexMax, RES_DAM.DamageIndex_BoscardinCording)
                            End If
                        Case Is = DAMAGEMETHOD_BURLAND_HOGGING
                            If LOADBEARTYP = BuildingType_LoadBearingWall Then
                                ' Uses the magnitude of Beta as the tilt value checked against the
                                ' hogging curves at eH.
                                RES_DAM.DamageIndex_Hogging = DamageCategoryHoggingBurland1997(RES_DAM.eH, Math.Max(Math.Abs(-RES_DAM.Beta), 0))
                                RES_DAM.DamageIndexMax = Math.Max(RES_DAM.DamageIndexMax, RES_DAM.DamageIndex_Hogging)
                            End If
                    End Select
                Next
            End If
        End Sub
        ''' <summary>
        ''' Starts at VERYSEVERE and returns the index of the first bound the width does not exceed.
        ''' For example, width 0.3 stops at bound 0.5, giving SLIGHT; exactly 0.1 gives VERYSLIGHT;
        ''' anything above the last bound stays VERYSEVERE.
        ''' </summary>
        Public Function CrackWidthDamageCategory(ByRef Cwidth As Double, ByRef MyI As ProjectInformation) As Integer
            CrackWidthDamageCategory = DAMAGECATEGORY_VERYSEVERE
            Dim BOUNDS(0 To 4) As Double
            BOUNDS(0) = 0.01
            BOUNDS(1) = 0.1
            BOUNDS(2) = 0.5
            BOUNDS(3) = 1.5
            BOUNDS(4) = 2.5

            ' Bounds are written for unit system 2. For any other system they are scaled by the
            ' ratio of UnitConvert(1).Dx to that system's Dx; for system 2 this ratio would be 1
            ' anyway.
            If Not MyI.UnitSystem = 2 Then
                Dim ConvFac As Double = UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                Array_Multiply(BOUNDS, ConvFac)
            End If
            If Cwidth > BOUNDS(4) Then
                CrackWidthDamageCategory = DAMAGECATEGORY_VERYSEVERE
            Else
                For I = 0 To BOUNDS.GetUpperBound(0)
                    If Cwidth <= BOUNDS(I) Then
                        CrackWidthDamageCategory = I
                        Exit For
                    End If
                Next
            End If

        End Function

        ''' <summary>
        ''' Any |eH| above 0.003 is SEVERE at once. Otherwise the curves are checked from category 3
        ''' down, and the first curve the tilt exceeds fixes the result. For example, with eH = 0
        ''' the limits are 0.0032, 0.0016, 0.00085 and 0.0005, so a tilt of 0.001 passes the first
        ''' two, exceeds 0.00085 and is SLIGHT.
        ''' </summary>
        Public Function DamageCategoryHoggingBurland1997(ByRef eH As Double, ByRef TILT As Double) As Integer
            DamageCategoryHoggingBurland1997 = DAMAGECATEGORY_SEVERE
            If Math.Abs(eH) > 0.003 Then Exit Function
            Dim CAT As Integer
            Dim XLIN(), YLIN() As Double
            Dim MYAngle As Double
            CAT = 3
            ' True scales the chart values by 0.01, turning the percent figures into plain ratios
            ' that match eH and TILT.
            Set_BurlandHogging(CAT, XLIN, YLIN, True)
            Find_VALatX(XLIN, YLIN, eH, MYAngle, 0)
            If Not TILT > MYAngle Then
                CAT = 2
                Set_BurlandHogging(CAT, XLIN, YLIN, True)
                DamageCategoryHoggingBurland1997 = DAMAGECATEGORY_MODERATE
                Find_VALatX(XLIN, YLIN, eH, MYAngle, 0)
                If Not TILT > MYAngle Then
                    CAT = 1
                    Set_BurlandHogging(CAT, XLIN, YLIN, True)
                    DamageCategoryHoggingBurland1997 = DAMAGECATEGORY_SLIGHT
                    Find_VALatX(XLIN, YLIN, eH, MYAngle, 0)
                    If Not TILT > MYAngle Then
                        CAT = 0
                        Set_BurlandHogging(CAT, XLIN, YLIN, True)
                        DamageCategoryHoggingBurland1997 = DAMAGECATEGORY_VERYSLIGHT
                        Find_VALatX(XLIN, YLIN, eH, MYAngle, 0)
                        If Not TILT > MYAngle Then
                            DamageCategoryHoggingBurland1997 = DAMAGECATEGORY_NEGLIGIBLE
                        End If
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Fills x and y with new array literals for one curve, so the optional 0.01 scaling never
        ''' compounds over repeated calls. Category 3 has three points and the others four; a CAT
        ''' outside 0 to 3 leaves the passed arrays as they were.
        ''' </summary>
        Public Sub Set_BurlandHogging(ByRef CAT As Integer, ByRef x() As Double, ByRef y() As Double, Optional ByVal SetAsNumbers As Boolean = False)
            Select Case CAT
                Case Is = 0
                    x = {0, 0.018, 0.05, 0.3}
                    y = {0.05, 0.045, 0, 0}
                Case Is = 1
                    x = {0, 0.025, 0.075, 0.3}
                    y = {0.085, 0.08, 0, 0}
                Case Is = 2
                    x = {0, 0.055, 0.15, 0.3}
                    y = {0.16, 0.13, 0, 0}
                Case Is = 3
                    x = {0, 0.1, 0.3}
                    y = {0.32, 0.275, 0}
            End Select
            If SetAsNumbers Then
                For I = 0 To x.GetUpperBound(0)
                    x(I) *= 0.01
                    y(I) *= 0.01
                Next
            End If
        End Sub
        ''' <summary>
        ''' Starts at SEVERE and drops one category each time the point lies inside the next
        ''' envelope, so VERYSLIGHT and VERYSEVERE never come from here. For example, BETA = 0.002
        ''' and eH = 0.0005 are inside the severe limit (Uc ≈ 0.00286) and the moderate limit (Uc ≈
        ''' 0.000795), but BETA exceeds 0.0016, so the result is SLIGHT.
        ''' </summary>
        Public Function DamageCategoryBoscardingCording(ByRef eH As Double, ByRef BETA As Double) As Integer

            DamageCategoryBoscardingCording = DAMAGECATEGORY_SEVERE
            Dim Uc As Double
            Dim BETAHFF As Double
            Uc = Set_BoscardingCordingVAL(BETA, BETAHFF, DAMAGECATEGORY_SEVERE)           'severe
            If Not BETA > BETAHFF Then
                If Not eH > Uc Then
                    'moderate
                    DamageCategoryBoscardingCording = DAMAGECATEGORY_MODERATE
                    Uc = Set_BoscardingCordingVAL(BETA, BETAHFF, DAMAGECATEGORY_MODERATE)
                    If Not BETA > BETAHFF Then
                        If Not eH > Uc Then
                            DamageCategoryBoscardingCording = DAMAGECATEGORY_SLIGHT
                            'Slight
                            Uc = Set_BoscardingCordingVAL(BETA, BETAHFF, DAMAGECATEGORY_SLIGHT)
                            If Not BETA > BETAHFF Then
                                If Not eH > Uc Then
                                    DamageCategoryBoscardingCording = DAMAGECATEGORY_NEGLIGIBLE
                                    'negligible
                                    Uc = Set_BoscardingCordingVAL(BETA, BETAHFF, DAMAGECATEGORY_NEGLIGIBLE)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Returns the elliptic strain limit UcMAX·sqrt(1 − (|AngDist|/BETAHFF)²), floored at 0, or
        ''' 0 when AngDist exceeds BETAHFF. It always passes BETAHFF back through AngMax, which
        ''' callers use for their distortion check.
        ''' </summary>
        Public Function Set_BoscardingCordingVAL(ByRef AngDist As Double, ByRef AngMax As Double, ByRef CAT As Integer) As Double
            Set_BoscardingCordingVAL = 0
            Dim BETAHFF, UcMAX As Double
            Select Case CAT
                Case Is = DAMAGECATEGORY_SEVERE
                    BETAHFF = 0.00665
                    UcMAX = 0.003
                Case Is = DAMAGECATEGORY_MODERATE
                    BETAHFF = 0.0033
                    UcMAX = 0.001
                Case Is = DAMAGECATEGORY_SLIGHT
                    BETAHFF = 0.0016
                    UcMAX = 0.00075
                Case Is = DAMAGECATEGORY_NEGLIGIBLE
                    BETAHFF = 0.0011
                    UcMAX = 0.0005
            End Select

            If AngDist <= BETAHFF Then
                Set_BoscardingCordingVAL = UcMAX * Math.Sqrt(Math.Max(1 - (Math.Abs(AngDist) / BETAHFF) ^ 2, 0))
            End If
            AngMax = BETAHFF

        End Function

        ''' <summary>
        ''' Produces nDIV+1 chart points of one envelope. The first call both gives y(0) = UcMAX and
        ''' sets AngMax, which the loop needs. x(0) and y(nDIV) keep their ReDim zeros. For nDIV = 4
        ''' on SEVERE, x runs 0, 0.0016625, 0.003325, 0.0049875, 0.00665.
        ''' </summary>
        Public Sub Set_BoscardinCordingCategoryLine(ByRef CAT As Integer, ByRef x() As Double, ByRef y() As Double, ByRef nDIV As Integer)
            Dim AngMax As Double
            Dim Uc_MIN As Double = Set_BoscardingCordingVAL(0, AngMax, CAT)
            ReDim x(0 To nDIV)
            ReDim y(0 To nDIV)
            y(0) = Uc_MIN
            For I = 1 To nDIV - 1
                x(I) = I * AngMax / (nDIV)
                y(I) = Set_BoscardingCordingVAL(x(I), AngMax, CAT)
            Next
            x(nDIV) = AngMax

        End Sub
        ''' <summary>
        ''' Negative categories, including the -1 "not assessed" marker, read as "N/A".
        ''' </summary>
        Public Function ReturnDamageCatDescribe(ByRef MyCAT As Integer) As String
            ReturnDamageCatDescribe = "N/A"
            If MyCAT >= 0 Then
                ReturnDamageCatDescribe = DAMAGE_DESCRIBE(MyCAT)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Result record for one stage or one merged envelope. A new instance holds 0 in every damage
    ''' index, which reads as negligible, until Analyze or SetMaxBLDGsettlementDamage sets them to
    ''' -1.
    ''' </summary>
    Public Class Building_SettlementDamage
        Public eH As Double 'Horizontal Ground Strain
        Public eT, eP As Double '.eT = Tensile Strain EP = Perpendicular Strain
        Public eM As Double ' buidling modulus strain
        ''' <summary>
        ''' Peak vertical movement divided by the sloped wall length, written by
        ''' Boone2001_Methodology.
        ''' </summary>
        Public Beta As Double
        ''' <summary>
        ''' Not computed in this module; when stages are merged it keeps the signed value with the
        ''' larger magnitude.
        ''' </summary>
        Public ROToutOfPlane As Double
        Public Cp As Double
        Public Ct As Double
        Public gammaMax As Double
        Public gammaAve As Double
        Public CrPmax As Double
        Public CrTmax As Double
        Public DamageIndex_Cr As Integer
        Public DamageIndex_Hogging As Integer
        Public DamageIndex_BoscardinCording As Integer
        Public DamageIndexMax As Integer
        'Cost summary
        Public UnitAreaCostAverage As Double
        Public UnitAreaCost95percent As Double
        Public TotalCostAverageMax As Double
        Public TotalCost95percentMax As Double
        Public DZmax As Double

#Region "IO"
        ''' <summary>
        ''' Writes a wrapper element with ID "List" and one child per item, with IDs counting from
        ''' 0. A Nothing list still writes the empty wrapper.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of Building_SettlementDamage), Optional ByRef GENNAME As String = "Building_SettlementDamageList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            Dim I As Integer = -1
            If L IsNot Nothing Then
                For Each B In L
                    I += 1
                    B.WriteToXML(w, I)
                Next
            End If
            w.WriteEndElement() 'methods
        End Sub
        ''' <summary>
        ''' Always replaces L with a new list. Only children named Building_SettlementDamage, the
        ''' default name WriteToXML uses, become items, so the caller passes the wrapper's child
        ''' nodes.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As XmlNodeList, ByRef L As List(Of Building_SettlementDamage))
            L = New List(Of Building_SettlementDamage)
            For Each wn As XmlNode In wl
                Dim EL As String = wn.LocalName
                Select Case EL
                    Case Is = "Building_SettlementDamage"
                        Dim D As New Building_SettlementDamage
                        D.ReadXML(wn.ChildNodes)
                        L.Add(D)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Numbers are turned into text by VB's culture-dependent conversion, and ReadXML parses
        ''' them with CDbl, so files read back consistently under the same regional number format.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "Building_SettlementDamage")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("eH", Me.eH)
            w.WriteElementString("eT", Me.eT)
            w.WriteElementString("eP", Me.eP)
            w.WriteElementString("eM", Me.eM)
            w.WriteElementString("Beta", Me.Beta)
            w.WriteElementString("ROToutOfPlane", Me.ROToutOfPlane)
            w.WriteElementString("Cp", Me.Cp)
            w.WriteElementString("Ct", Me.Ct)
            w.WriteElementString("gammaMax", Me.gammaMax)
            w.WriteElementString("gammaAve", Me.gammaAve)
            w.WriteElementString("CrPmax", Me.CrPmax)
            w.WriteElementString("CrTmax", Me.CrTmax)
            w.WriteElementString("DamageIndex_Cr", Me.DamageIndex_Cr)
            w.WriteElementString("DamageIndex_Hogging", Me.DamageIndex_Hogging)
            w.WriteElementString("DamageIndex_BoscardinCording", Me.DamageIndex_BoscardinCording)
            w.WriteElementString("DamageIndexMax", Me.DamageIndexMax)
            w.WriteElementString("UnitAreaCostAverage", Me.UnitAreaCostAverage)
            w.WriteElementString("UnitAreaCost95percent", Me.UnitAreaCost95percent)
            w.WriteElementString("TotalCostAverageMax", Me.TotalCostAverageMax)
            w.WriteElementString("TotalCost95percentMax", Me.TotalCost95percentMax)
            w.WriteElementString("DZmax", Me.DZmax)
            w.WriteEndElement() 'settlement category
        End Sub

        ''' <summary>
        ''' Unknown element names are ignored, and fields with no element keep their current values.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)
            For Each wn As XmlNode In wl
                Dim EL As String = wn.LocalName
                Select Case EL
                    Case Is = "eH"
                        eH = CDbl(wn.InnerText)
                    Case Is = "eT"
                        eT = CDbl(wn.InnerText)
                    Case Is = "eP"
                        eP = CDbl(wn.InnerText)
                    Case Is = "eM"
                        eM = CDbl(wn.InnerText)
                    Case Is = "Beta"
                        Beta = CDbl(wn.InnerText)
                    Case Is = "ROToutOfPlane"
                        ROToutOfPlane = CDbl(wn.InnerText)
                    Case Is = "Cp"
                        Cp = CDbl(wn.InnerText)
                    Case Is = "Ct"
                        Ct = CDbl(wn.InnerText)
                    Case Is = "gammaMax"
                        gammaMax = CDbl(wn.InnerText)
                    Case Is = "gammaAve"
                        gammaAve = CDbl(wn.InnerText)
                    Case Is = "CrPmax"
                        CrPmax = CDbl(wn.InnerText)
                    Case Is = "CrTmax"
                        CrTmax = CDbl(wn.InnerText)
                    Case Is = "DamageIndex_Cr"
                        DamageIndex_Cr = CInt(wn.InnerText)
                    Case Is = "DamageIndex_Hogging"
                        DamageIndex_Hogging = CInt(wn.InnerText)
                    Case Is = "DamageIndex_BoscardinCording"
                        DamageIndex_BoscardinCording = CInt(wn.InnerText)
                    Case Is = "DamageIndexMax"
                        DamageIndexMax = CInt(wn.InnerText)
                    Case Is = "UnitAreaCostAverage"
                        UnitAreaCostAverage = CDbl(wn.InnerText)
                    Case Is = "UnitAreaCost95percent"
                        UnitAreaCost95percent = CDbl(wn.InnerText)
                    Case Is = "TotalCostAverageMax"
                        TotalCostAverageMax = CDbl(wn.InnerText)
                    Case Is = "TotalCost95percentMax"
                        TotalCost95percentMax = CDbl(wn.InnerText)
                    Case Is = "DZmax"
                        DZmax = CDbl(wn.InnerText)
                End Select
            Next
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' One stage of movement along a wall. Every array is indexed by wall point and sized 0 to n by
    ''' resetStageResults.
    ''' </summary>
    Public Class BuildingWallStageSettlement
        Public MyX() As Double 'output chainage
        Public XfromWall() As Double
        Public YfromWall() As Double
        Public MyY() As Double
        Public g() As Double
        Public MyDH() As Double 'Incremental horizontal movement
        Public MyDZ() As Double 'Incremental vertical settlement
        Public MyDv() As Double 'Incremental vertical settlement
        Public MyDvP() As Double 'Incremental vertical settlement
        Public eH() As Double 'Horizontal Ground Strain
        Public MyDX() As Double 'Incremental Changes In X
        Public MyDY() As Double 'Incremental Changes in Y
        Public ROTout() As Double
        Public SettleDamage As New Building_SettlementDamage
        ''' <summary>
        ''' Returns 0 when the settlement array has not been allocated.
        ''' </summary>
        Public Function ReturnMaxSettlement() As Double
            If MyDZ Is Nothing Then
                Return 0
            Else
                Return Array_FindMax(MyDZ)
            End If

        End Function

    End Class
    ''' <summary>
    ''' Per-wall holder: MyPT sets the point count, and RES holds one entry per stage whose arrays
    ''' match that count.
    ''' </summary>
    Public Class BuildingWallSettlementResults
        'result holder for the settlement of a particular building/wall
        Public MyPT() As NODE ' points along the wall
        Public RES As New List(Of BuildingWallStageSettlement)
        Public Index As Integer 'index for the  Wall obj in i.WALLS
        Public Hwall As Double
        Public Lwall, LwallCLEAR, HwallCLEAR As Double
        Public Describe As String
        Public WallType As Integer
        Public IsLocationType As Integer
        Public LoadBearingType As Integer
        ''' <summary>
        ''' Strain threshold passed to Analyze; only strain above it produces crack width.
        ''' </summary>
        Public eCrit As Double = 0.003
        Public MatCritIndex As Integer = -1
        Public DZmax As Double = 0
        Public Sub New()
        End Sub
        ''' <summary>
        ''' sets up the wall building result object with its points.
        ''' </summary>
        ''' <param name="n">the upper bound of the points along the wall</param>
        Public Sub New(ByVal n As Integer)
            ResetPoints(n)
        End Sub
        ''' <summary>
        ''' The return value starts at 0, so the result is 0 with no stages and never negative.
        ''' </summary>
        Public Function ReturnMaxSettlement() As Double
            For Each R In Me.RES
                ReturnMaxSettlement = Math.Max(ReturnMaxSettlement, R.ReturnMaxSettlement)
            Next
        End Function

        ''' <summary>
        ''' SetCoordinates must run first, because ResetStages sizes every stage array from the
        ''' upper bound of the new MyPT.
        ''' </summary>
        Public Sub SetAll(ByRef nST As Integer, ByRef DX1 As Double, ByRef xb1 As Double, ByRef yb1 As Double, ByRef xb2 As Double, ByRef yb2 As Double, ByRef zB As Double, ByRef Hw As Double)
            'sets all of the resulst up to zero 
            SetCoordinates(xb1, yb1, xb2, yb2, zB, DX1)
            Dim n As Integer = MyPT.GetUpperBound(0)
            ResetStages(nST, n)
            Me.Hwall = Hw
        End Sub
        Public Sub ResetPoints(ByRef n As Integer)
            ReDim MyPT(0 To n)
        End Sub
        Public Sub ResetPoints(ByRef DX1 As Double, ByRef MyL As Double)
            ' The point count converts to Integer with VB rounding. For example, L = 10 and DX1 =
            ' 0.5 give 20, so there are 21 points. A zero length still gets 1, so both ends exist.
            Dim nPT As Integer = Math.Max(Math.Abs(MyL) / DX1, 1)
            ResetPoints(nPT)
        End Sub
        Public Sub ResetStages(ByRef nST As Integer, ByVal n As Integer)
            RES.Clear()
            Me.DZmax = 0
            ' Creates nST+1 stages, numbered 0 to nST, replacing any previous ones.
            For I = 0 To nST
                Dim myRES As New BuildingWallStageSettlement
                RES.Add(myRES)
                resetStageResults(n, RES(I))
            Next
        End Sub
        ''' <summary>
        ''' The parameter RES shadows the class field. Every array is reallocated and therefore
        ''' zeroed.
        ''' </summary>
        Private Sub resetStageResults(ByVal n As Integer, ByRef RES As BuildingWallStageSettlement)
            ReDim RES.MyX(0 To n)
            ReDim RES.XfromWall(0 To n)
            ReDim RES.YfromWall(0 To n)
            ReDim RES.MyY(0 To n)
            ReDim RES.g(0 To n)
            ReDim RES.MyDH(0 To n) 'Incremental horizontal movement
            ReDim RES.MyDZ(0 To n) 'Incremental vertical settlement
            ReDim RES.MyDv(0 To n) 'Incremental vertical settlement
            ReDim RES.MyDvP(0 To n) 'Incremental vertical settlement
            ReDim RES.eH(0 To n) 'Horizontal Ground Strain
            ReDim RES.MyDX(0 To n) 'Incremental Changes In X
            ReDim RES.MyDY(0 To n) 'Incremental Changes in Y
            ReDim RES.ROTout(0 To n)
        End Sub
        ''' <summary>
        ''' Uses the default point spacing of 0.5.
        ''' </summary>
        Public Sub SetCoordinates(ByRef W As BuildingWall)
            SetCoordinates(W.xb1, W.yb1, W.xb2, W.yb2, W.zb)
        End Sub
        ''' <summary>
        ''' Points are evenly spaced from end 1 to end 2 at constant height Zb. The division is
        ''' floating-point, and n is at least 1, so I/n is always defined.
        ''' </summary>
        Public Sub SetCoordinates(ByRef xb1 As Double, ByRef yb1 As Double, ByRef xb2 As Double, ByRef yb2 As Double, ByRef Zb As Double, Optional ByVal DL1 As Double = 0.5)
            'Sets the differnce between points 1 and 2
            Dim MyL As Double = Math.Sqrt((xb1 - xb2) ^ 2 + (yb1 - yb2) ^ 2)
            ResetPoints(DL1, MyL)
            Dim n As Integer = MyPT.GetUpperBound(0)

            For I = 0 To n
                MyPT(I).X = xb1 + (xb2 - xb1) * I / n
                MyPT(I).Y = yb1 + (yb2 - yb1) * I / n
                MyPT(I).Z = Zb
            Next
        End Sub

        ''' <summary>
        ''' MyX is the plan distance from the first point. When |cos θ| rounds to 1 at three
        ''' decimals (e.g. θ = 0.02), XfromWall is just |X − Xexc| and Y is kept as is. Otherwise
        ''' each point goes through Rotate_Coordinates about (Xexc, Yexc) by −θ, and the rotated
        ''' values are stored.
        ''' </summary>
        Public Sub SetStageResultXvals(ByRef RES As BuildingWallStageSettlement, Optional ByVal THETAradEXC As Double = 0, Optional ByVal Xexc As Double = 0, Optional ByVal Yexc As Double = 0)


            Dim J As Integer
            Dim n As Integer = Me.MyPT.GetUpperBound(0)
            Dim X, Y As Double
            If Math.Round(Math.Abs(Math.Cos(THETAradEXC)), 3) = 1 Then
                For J = 0 To n
                    RES.MyX(J) = Node_DistancePlan(MyPT(0), MyPT(J))
                    RES.XfromWall(J) = Math.Abs(Me.MyPT(J).X - Xexc)
                    RES.YfromWall(J) = Me.MyPT(J).Y
                Next
            Else
                For J = 0 To n
                    X = Me.MyPT(J).X
                    Y = Me.MyPT(J).Y
                    Rotate_Coordinates(X, Y, Xexc, Yexc, -THETAradEXC)
                    RES.MyX(J) = Node_DistancePlan(MyPT(0), MyPT(J))
                    RES.XfromWall(J) = X
                    RES.YfromWall(J) = Y
                Next
            End If

        End Sub
        ''' <summary>
        ''' Alternative to SetStageResultXvals: distances are measured along the wall from its first
        ''' point, and Y is zero.
        ''' </summary>
        Public Sub SetXYfromWallFromNodes(ByRef RES1 As BuildingWallStageSettlement)
            For J = 0 To MyPT.GetUpperBound(0)
                RES1.XfromWall(J) = Node_DistancePlan(Me.MyPT(0), MyPT(J))
                RES1.YfromWall(J) = 0
            Next
        End Sub
        ''' <summary>
        ''' xf is made the larger of the two end XfromWall values. The stored Lwall, HwallCLEAR and
        ''' eCrit supply the length, height and threshold, and results land in RES2.SettleDamage.
        ''' </summary>
        Public Sub PerformDamageAssesment(ByRef MyBuildType As Integer, ByRef RES2 As BuildingWallStageSettlement, ByRef MyI As ProjectInformation, ByRef DamageMethods As List(Of Integer))
            Dim DV As New BuildingDamageAssessmentMethods
            Dim xf As Double = RES2.XfromWall(0)
            Dim xn As Double = RES2.XfromWall(RES2.XfromWall.GetUpperBound(0))
            If xf < xn Then SwapValues(xf, xn)
            DV.Analyze(MyPT(0).Z, RES2.XfromWall, RES2.MyDZ, Me.Lwall, xf, xn, HwallCLEAR, MyBuildType, eCrit, RES2.SettleDamage, RES2, MyI, DamageMethods, Me.MyPT)
        End Sub
        ''' <summary>
        ''' Folds every stage into a worst-case record. Indices start at -1 so assessed stages win,
        ''' but numeric fields start at 0, so an all-negative quantity such as Beta merges to 0.
        ''' </summary>
        Public Function SetMaxBLDGsettlementDamage() As Building_SettlementDamage
            SetMaxBLDGsettlementDamage = New Building_SettlementDamage
            SetMaxBLDGsettlementDamage.DamageIndex_BoscardinCording = -1
            SetMaxBLDGsettlementDamage.DamageIndex_Cr = -1
            SetMaxBLDGsettlementDamage.DamageIndex_Hogging = -1
            SetMaxBLDGsettlementDamage.DamageIndexMax = -1
            For I = 0 To Me.RES.Count - 1
                SetMaxBLDGsettlementDamage = SetMaxBLDGsettlementDamage(SetMaxBLDGsettlementDamage, Me.RES(I).SettleDamage)
            Next
        End Function
        ''' <summary>
        ''' Takes the field-by-field maximum. ROToutOfPlane keeps the signed value with the larger
        ''' magnitude, with ties going to val2. The cost fields and DZmax are not carried over.
        ''' </summary>
        Public Function SetMaxBLDGsettlementDamage(ByVal val1 As Building_SettlementDamage, ByRef val2 As Building_SettlementDamage) As Building_SettlementDamage
            SetMaxBLDGsettlementDamage = New Building_SettlementDamage
            SetMaxBLDGsettlementDamage.Beta = Math.Max(val1.Beta, val2.Beta)
            SetMaxBLDGsettlementDamage.Cp = Math.Max(val1.Cp, val2.Cp)
            SetMaxBLDGsettlementDamage.Ct = Math.Max(val1.Ct, val2.Ct)
            SetMaxBLDGsettlementDamage.CrPmax = Math.Max(val1.CrPmax, val2.CrPmax)
            SetMaxBLDGsettlementDamage.CrTmax = Math.Max(val1.CrTmax, val2.CrTmax)
            SetMaxBLDGsettlementDamage.eH = Math.Max(val1.eH, val2.eH)
            SetMaxBLDGsettlementDamage.eM = Math.Max(val1.eM, val2.eM)
            SetMaxBLDGsettlementDamage.eP = Math.Max(val1.eP, val2.eP)
            SetMaxBLDGsettlementDamage.eT = Math.Max(val1.eT, val2.eT)
            SetMaxBLDGsettlementDamage.gammaAve = Math.Max(val1.gammaAve, val2.gammaAve)
            SetMaxBLDGsettlementDamage.gammaMax = Math.Max(val1.gammaMax, val2.gammaMax)
            SetMaxBLDGsettlementDamage.DamageIndex_BoscardinCording = Math.Max(val1.DamageIndex_BoscardinCording, val2.DamageIndex_BoscardinCording)
            SetMaxBLDGsettlementDamage.DamageIndex_Cr = Math.Max(val1.DamageIndex_Cr, val2.DamageIndex_Cr)
            SetMaxBLDGsettlementDamage.DamageIndexMax = Math.Max(val1.DamageIndexMax, val2.DamageIndexMax)
            SetMaxBLDGsettlementDamage.DamageIndex_Hogging = Math.Max(val1.DamageIndex_Hogging, val2.DamageIndex_Hogging)
            If Math.Abs(val1.ROToutOfPlane) > Math.Abs(val2.ROToutOfPlane) Then
                SetMaxBLDGsettlementDamage.ROToutOfPlane = val1.ROToutOfPlane
            Else
                SetMaxBLDGsettlementDamage.ROToutOfPlane = val2.ROToutOfPlane
            End If

        End Function
        ''' <summary>
        ''' Rows are the 16 quantities and columns are stages, plus a leading label column when
        ''' headers are requested; e.g. 3 stages with headers give OUT(0..15, 0..3). Strains are
        ''' rounded to 6 places and widths to MyI.RoundDX+1 places, then stored as text.
        ''' </summary>
        Public Function GenerateDamageMaxSummaryTableAllStages(ByRef MyI As ProjectInformation, Optional ByVal IncludeHeadersB As Boolean = True) As String(,)
            Const nP As Integer = 15
            Dim nRes As Integer
            Dim ICol As Integer = -1
            Dim C As New BuildingDamageAssessmentMethods

            nRes = Me.RES.Count - 1
            If IncludeHeadersB Then nRes += 1
            Dim OUT(0 To nP, 0 To nRes) As String
            If IncludeHeadersB Then
                ICol += 1
                OUT(0, ICol) = "Stage"
                OUT(1, ICol) = GREEK_Epsilon + ".H.Max"
                OUT(2, ICol) = GREEK_Epsilon + ".T.Max"
                OUT(3, ICol) = GREEK_Epsilon + ".P.Max"
                OUT(4, ICol) = GREEK_BETA
                OUT(5, ICol) = GREEK_THETA + ".out"
                OUT(6, ICol) = GREEK_GAMMA + ".Max"
                OUT(7, ICol) = GREEK_GAMMA + ".Ave"
                OUT(8, ICol) = "C.p (" & MyI.UnitD & ")"
                OUT(9, ICol) = "C.t (" & MyI.UnitD & ")"
                OUT(10, ICol) = "Cr.p (" & MyI.UnitD & ")"
                OUT(11, ICol) = "Cr.t (" & MyI.UnitD & ")"
                OUT(12, ICol) = "Max. Damage Category"
                OUT(13, ICol) = "Cat. Cracks"
                OUT(14, ICol) = "Cat. Boscardin"
                OUT(15, ICol) = "Cat. Burland"
            End If
            For iT = 0 To Me.RES.Count - 1
                ICol += 1
                OUT(0, ICol) = "Stage: " & iT
                OUT(1, ICol) = Math.Round(RES(iT).SettleDamage.eH, 6)
                OUT(2, ICol) = Math.Round(RES(iT).SettleDamage.eT, 6)
                OUT(3, ICol) = Math.Round(RES(iT).SettleDamage.eP, 6)
                OUT(4, ICol) = Math.Round(RES(iT).SettleDamage.Beta, 6)
                OUT(5, ICol) = Math.Round(RES(iT).SettleDamage.ROToutOfPlane, 6)
                OUT(6, ICol) = Math.Round(RES(iT).SettleDamage.gammaMax, 6)
                OUT(7, ICol) = Math.Round(RES(iT).SettleDamage.gammaAve, 6)
                OUT(8, ICol) = Math.Round(RES(iT).SettleDamage.Cp, MyI.RoundDX + 1)
                OUT(9, ICol) = Math.Round(RES(iT).SettleDamage.Ct, MyI.RoundDX + 1)
                OUT(10, ICol) = Math.Round(RES(iT).SettleDamage.CrPmax, MyI.RoundDX + 1)
                OUT(11, ICol) = Math.Round(RES(iT).SettleDamage.CrTmax, MyI.RoundDX + 1)
                OUT(12, ICol) = C.ReturnDamageCatDescribe(RES(iT).SettleDamage.DamageIndexMax)
                OUT(13, ICol) = C.ReturnDamageCatDescribe(RES(iT).SettleDamage.DamageIndex_Cr)
                OUT(14, ICol) = C.ReturnDamageCatDescribe(RES(iT).SettleDamage.DamageIndex_BoscardinCording)
                OUT(15, ICol) = C.ReturnDamageCatDescribe(RES(iT).SettleDamage.DamageIndex_Hogging)
            Next
            Return OUT
        End Function

        ''' <summary>
        ''' Returns 0 for an empty list.
        ''' </summary>
        Private Function SumList(ByRef L As List(Of Double)) As Double
            SumList = 0
            If L.Count > 0 Then
                For I = 0 To L.Count - 1
                    SumList += L(I)
                Next
            End If
        End Function

    End Class

End Module

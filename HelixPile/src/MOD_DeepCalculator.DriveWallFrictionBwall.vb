' Rescales the driving earth pressures stored on a wall's spring ends for one stage, or replaces
' them with a two-step rectangular diagram. Drive_ReCALC_WallFriction_With_Bwall reads each active
' spring's friction angle, pressure Sa and value R. It gets a wall friction angle from
' Return_ActiveWallFrictionDeltaRAD, converts the pressures from a Rankine basis to a Coulomb
' coefficient for an inclined, rough wall, and writes Sa and R back into the WallResults passed by
' reference. Drive_TwoStep instead sets R on each spring end from the excavation depth and a water
' elevation. Both append a readable calculation trace to tempECHO, and Drive_TwoStep also records
' its values through the XML result builder.
Option Strict Off
Option Explicit On
Imports GeometryLibNet
Imports MathNet.Numerics.RootFinding
Imports DeepEx2.DeepExLink
Imports MathNet.Numerics
Imports System.Data.SqlClient
Imports DeepEx2
Imports System.Diagnostics.Eventing.Reader
Imports DeepEx2.CalculationResult
Imports MathNet.Numerics.Distributions

Imports Clipper2Lib
Imports HelixPile.MODprojectInfo
Imports CBIOS4NETnamespace
Imports System.Text.Json.Nodes
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' DR_Side picks the spring set: -1 works on SpLI/SpLJ with wall angles BL, 1 works on
    ''' SpRI/SpRJ with angles BR, and any other value changes nothing. MyN is the stage index used
    ''' on every spring property. Only springs that are active at stage MyN and have a positive
    ''' friction angle are touched.
    ''' </summary>
    Public Sub Drive_ReCALC_WallFriction_With_Bwall(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef SetBtoVertical As Boolean, ByRef GetToHorizontal As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef Winst As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil))
        Dim i As Integer
        ' All angles here are in radians, because they are passed straight to Math.Sin and
        ' Math.Cos and are converted to degrees only for the echo text.
        Dim KaRank As Double, KaCoul As Double, KaCoulWall As Double, KaCoul_With_DFR As Double, Bwall As Double
        Dim DFR As Double, FR As Double, Ka As Double, Salfa As Double, R As Double
        ' Holds the soil index of the last spring written to the echo, so a soil block is printed
        ' only when the soil changes between consecutive processed springs. The start value of -1
        ' makes the first processed spring always print.
        Dim LastSoil As Integer = -1
        Dim DELTAc As Double

        If (DR_Side = -1) Then
            For i = 0 To MyW.Nd
                Bwall = MyW.BL(i)
                KaCoul_With_DFR = 1
                ' SetBtoVertical overrides the stored wall angle with 90 degrees, so sin(Bwall) =
                ' 1 and the inclined-wall terms reduce to the vertical case.
                If SetBtoVertical = True Then Bwall = Math.PI / 2
                ' This is the multiplier that turns the inclined-wall coefficient into the
                ' horizontal part. It is replaced by sin(Bwall - DFR) whenever wall friction is
                ' used.
                If GetToHorizontal = True Then KaCoul_With_DFR = Math.Sin(Bwall)
                If (MyW.SpLI(i).IsActive(MyN) = True) AndAlso (MyW.SpLI(i).Fr(MyN) > 0) Then
                    FR = MyW.SpLI(i).Fr(MyN)
                    R = MyW.SpLI(i).R(MyN)
                    Salfa = MyW.SpLI(i).Sa(MyN)

                    ' With wall friction enabled, the horizontal multiplier also accounts for the
                    ' friction angle. For example, Bwall = 90 deg and DFR = 20 deg give sin(70
                    ' deg) ≈ 0.940. Without wall friction, DFR stays 0 and the multiplier set
                    ' above is kept.
                    If MyST.UseWallFRA = True Then
                        DFR = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                        KaCoul_With_DFR = Math.Sin(Bwall - DFR)
                    Else
                        DFR = 0
                    End If

                    ' Rankine active coefficient, used as the basis that the stored Sa is assumed
                    ' to follow. For example, FR = 30 deg gives (1 - 0.5) / (1 + 0.5) = 0.333.
                    KaRank = (1 - Math.Sin(FR)) / (1 + Math.Sin(FR))
                    ' Coulomb coefficient for a vertical wall with wall friction. With DFR = 0 and
                    ' FR = 30 deg it gives 0.75 / (1 + 0.5)^2 = 0.333, the same as Rankine. It is
                    ' kept as the fallback for near-horizontal wall angles and for the echo.
                    KaCoul = ((Math.Cos(FR) * Math.Cos(FR)) / (Math.Cos(DFR) * ((1 + Math.Sqrt((Math.Sin(DFR + FR) * Math.Sin(FR)) / (Math.Cos(DFR)))) ^ 2)))
                    ' Inclined-wall Coulomb coefficient, with the surface inclination argument
                    ' passed as 0.
                    KaCoulWall = MODsoils.Coulomb_Ka(FR, Bwall, 0, DFR, True, False)
                    ' For small nonzero wall angles (|Bwall| up to 0.2 rad), a NaN coefficient is
                    ' replaced by the vertical-wall value times sin|Bwall|. The horizontal
                    ' multiplier is then set to 1, because the sine factor is already applied. An
                    ' angle that rounds to 0 at three decimals gives a zero coefficient, so Ka, Sa
                    ' and R all end up 0.
                    If Math.Abs(Bwall) <= 12 / 60 And Math.Round(Bwall, 3) <> 0 Then
                        If Double.IsNaN(KaCoulWall) = True Then
                            KaCoulWall = KaCoul * Math.Sin(Math.Abs(Bwall))
                            KaCoul_With_DFR = 1
                        End If
                    ElseIf Math.Round(Bwall, 3) = 0 Then
                        KaCoulWall = 0
                    End If
                    ' Ka is the horizontal coefficient that the Rankine-based values are rescaled
                    ' to.
                    Ka = KaCoulWall * KaCoul_With_DFR
                    ' Cohesion correction added to the rescaled pressure. When Ka equals KaRank it
                    ' is 2c(sqrt(Ka) - sqrt(Ka)) = 0, so Sa comes back unchanged.
                    DELTAc = (2 * MyW.SpLI(i).c(MyN)) * ((Ka / (Math.Sqrt(KaRank))) - Math.Sqrt(Ka))
                    ' Sa is scaled by Ka / KaRank, corrected for cohesion and clamped at zero. For
                    ' example, Salfa = 10, Ka = 0.3, KaRank = 0.333 and c = 0 give Sa = 9.0.
                    MyW.SpLI(i).Sa(MyN) = Math.Max(Salfa * Ka / KaRank + DELTAc, 0)
                    ' R follows Sa by the same ratio, so the cohesion correction and the zero
                    ' clamp carry into R. When the old Sa is 0 that ratio cannot be formed, so
                    ' plain Ka / KaRank is used instead.
                    If Salfa = 0 Then
                        MyW.SpLI(i).R(MyN) = R * Ka / KaRank
                    Else
                        MyW.SpLI(i).R(MyN) = R * MyW.SpLI(i).Sa(MyN) / Salfa
                    End If
                    ' Soils.Item needs SoilIndex to be a valid index into the Soils list, or the
                    ' lookup throws.
                    If LastSoil <> MyW.SpLI(i).SoilIndex(MyN) Then
                        tempECHO = tempECHO & vbCrLf
                        tempECHO = tempECHO & MySpaceS & "Soil type for left springs: " & Soils.Item(MyW.SpLI(i).SoilIndex(MyN)).Name & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Soil Friction: FR = " & Math.Round(FR * 180 / Math.PI, 2) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Wall Friction: DFR = " & Math.Round(DFR * 180 / Math.PI, 2) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & Math.Round(KaRank, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Math.Round(KaCoul, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with wall inclination, wall friction and no surface inclination: Ka= (Sin(Bwall + FR) * Sin(Bwall + FR)) / (Sin(Bwall) * Sin(Bwall) * Sin(Bwall - DFR) * (1 + Sqrt(Sin(FR + DFR) * Sin(FR - aSUR) / (Sin(Bwall - DFR) * Sin(Bwall + aSUR)))) = " & Math.Round(KaCoulWall, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Wall inclintion Angle B = " & Math.Round((180 * Bwall) / (Math.PI), 3) & " deg" & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Horizontal component: Ka = kCoul * Sin(B - DFR) = " & Math.Round(Ka, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & Math.Round(DELTAc, 3) & vbCrLf
                        LastSoil = MyW.SpLI(i).SoilIndex(MyN)
                    End If
                End If
                If (MyW.SpLJ(i).IsActive(MyN) = True) AndAlso (MyW.SpLJ(i).Fr(MyN) > 0) Then
                    FR = MyW.SpLJ(i).Fr(MyN)
                    R = MyW.SpLJ(i).R(MyN)
                    Salfa = MyW.SpLJ(i).Sa(MyN)

                    If MyST.UseWallFRA = True Then
                        DFR = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                        KaCoul_With_DFR = Math.Sin(Bwall - DFR)
                    Else
                        DFR = 0
                    End If

                    KaRank = (1 - Math.Sin(FR)) / (1 + Math.Sin(FR))
                    KaCoul = ((Math.Cos(FR) * Math.Cos(FR)) / (Math.Cos(DFR) * ((1 + Math.Sqrt((Math.Sin(DFR + FR) * Math.Sin(FR)) / (Math.Cos(DFR)))) ^ 2)))

                    KaCoulWall = MODsoils.Coulomb_Ka(FR, Bwall, 0, DFR, True, False)
                    If Math.Abs(Bwall) <= 12 / 60 And Math.Round(Bwall, 3) <> 0 Then
                        If Double.IsNaN(KaCoulWall) = True Then
                            KaCoulWall = KaCoul * Math.Sin(Math.Abs(Bwall))
                            KaCoul_With_DFR = 1
                        End If
                    ElseIf Math.Round(Bwall, 3) = 0 Then
                        KaCoulWall = 0
                    End If
                    Ka = KaCoulWall * KaCoul_With_DFR
                    DELTAc = (2 * MyW.SpLJ(i).c(MyN)) * ((Ka / (Math.Sqrt(KaRank))) - Math.Sqrt(Ka))
                    MyW.SpLJ(i).Sa(MyN) = Math.Max(Salfa * Ka / KaRank + DELTAc, 0)
                    If Salfa = 0 Then
                        MyW.SpLJ(i).R(MyN) = R * Ka / KaRank
                    Else
                        MyW.SpLJ(i).R(MyN) = R * MyW.SpLJ(i).Sa(MyN) / Salfa
                    End If

                    If LastSoil <> MyW.SpLJ(i).SoilIndex(MyN) Then
                        tempECHO = tempECHO & vbCrLf
                        tempECHO = tempECHO & MySpaceS & "Soil type for left springs: " & Soils.Item(MyW.SpLJ(i).SoilIndex(MyN)).Name & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Soil Friction: FR = " & Math.Round(FR * 180 / Math.PI, 2) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Wall Friction: DFR = " & Math.Round(DFR * 180 / Math.PI, 2) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & Math.Round(KaRank, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Math.Round(KaCoul, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with wall inclination, wall friction and no surface inclination: Ka= (Sin(Bwall + FR) * Sin(Bwall + FR)) / (Sin(Bwall) * Sin(Bwall) * Sin(Bwall - DFR) * (1 + Sqrt(Sin(FR + DFR) * Sin(FR - aSUR) / (Sin(Bwall - DFR) * Sin(Bwall + aSUR)))) = " & Math.Round(KaCoulWall, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Wall inclintion Angle B = " & Math.Round((180 * Bwall) / (Math.PI), 3) & " deg" & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Horizontal component: Ka = kCoul * Sin(B - DFR) = " & Math.Round(Ka, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & Math.Round(DELTAc, 3) & vbCrLf
                        LastSoil = MyW.SpLJ(i).SoilIndex(MyN)
                    End If
                End If
            Next
        End If

        ' Right side: the same per-node procedure as the left side, applied to SpRI/SpRJ with wall
        ' angles BR.
        If (DR_Side = 1) Then
            For i = 0 To MyW.Nd
                Bwall = MyW.BR(i)
                KaCoul_With_DFR = 1
                If SetBtoVertical = True Then Bwall = Math.PI / 2
                If GetToHorizontal = True Then KaCoul_With_DFR = Math.Sin(Bwall)
                If (MyW.SpRI(i).IsActive(MyN) = True) AndAlso (MyW.SpRI(i).Fr(MyN) > 0) Then
                    FR = MyW.SpRI(i).Fr(MyN)
                    R = MyW.SpRI(i).R(MyN)
                    Salfa = MyW.SpRI(i).Sa(MyN)
                    If MyST.UseWallFRA = True Then
                        DFR = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                        KaCoul_With_DFR = Math.Sin(Bwall - DFR)
                    Else
                        DFR = 0
                    End If
                    KaRank = (1 - Math.Sin(FR)) / (1 + Math.Sin(FR))
                    KaCoul = ((Math.Cos(FR) * Math.Cos(FR)) / (Math.Cos(DFR) * ((1 + Math.Sqrt((Math.Sin(DFR + FR) * Math.Sin(FR)) / (Math.Cos(DFR)))) ^ 2)))

                    KaCoulWall = MODsoils.Coulomb_Ka(FR, Bwall, 0, DFR, True, False)
                    If Math.Abs(Bwall) <= 12 / 60 And Math.Round(Bwall, 3) <> 0 Then
                        If Double.IsNaN(KaCoulWall) = True Then
                            KaCoulWall = KaCoul * Math.Sin(Math.Abs(Bwall))
                            KaCoul_With_DFR = 1
                        End If
                    ElseIf Math.Round(Bwall, 3) = 0 Then
                        KaCoulWall = 0
                    End If
                    Ka = KaCoulWall * KaCoul_With_DFR
                    DELTAc = (2 * MyW.SpRI(i).c(MyN)) * ((Ka / (Math.Sqrt(KaRank))) - Math.Sqrt(Ka))
                    MyW.SpRI(i).Sa(MyN) = Math.Max(Salfa * Ka / KaRank + DELTAc, 0)
                    If Salfa = 0 Then
                        MyW.SpRI(i).R(MyN) = R * Ka / KaRank
                    Else
                        MyW.SpRI(i).R(MyN) = R * MyW.SpRI(i).Sa(MyN) / Salfa
                    End If
                    If LastSoil <> MyW.SpRI(i).SoilIndex(MyN) Then
                        tempECHO = tempECHO & vbCrLf
                        tempECHO = tempECHO & MySpaceS & "Soil type for left springs: " & Soils.Item(MyW.SpRI(i).SoilIndex(MyN)).Name & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Soil Friction: FR = " & Math.Round(FR * 180 / Math.PI, 2) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Wall Friction: DFR = " & Math.Round(DFR * 180 / Math.PI, 2) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & Math.Round(KaRank, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Math.Round(KaCoul, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with wall inclination, wall friction and no surface inclination: Ka= (Sin(Bwall + FR) * Sin(Bwall + FR)) / (Sin(Bwall) * Sin(Bwall) * Sin(Bwall - DFR) * (1 + Sqrt(Sin(FR + DFR) * Sin(FR - aSUR) / (Sin(Bwall - DFR) * Sin(Bwall + aSUR)))) = " & Math.Round(KaCoulWall, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Wall inclintion Angle B = " & Math.Round((180 * Bwall) / (Math.PI), 3) & " deg" & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Horizontal component: Ka = kCoul * Sin(B - DFR) = " & Math.Round(Ka, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & Math.Round(DELTAc, 3) & vbCrLf
                        LastSoil = MyW.SpRI(i).SoilIndex(MyN)
                    End If
                End If
                ' The J end on the right computes its inclined-wall coefficient inline instead of
                ' calling Coulomb_Ka.
                If (MyW.SpRJ(i).IsActive(MyN) = True) AndAlso (MyW.SpRJ(i).Fr(MyN) > 0) Then
                    FR = MyW.SpRJ(i).Fr(MyN)
                    R = MyW.SpRJ(i).R(MyN)

                    Salfa = MyW.SpRJ(i).Sa(MyN)
                    If MyST.UseWallFRA = True Then
                        DFR = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                        KaCoul_With_DFR = Math.Sin(Bwall - DFR)
                    Else
                        DFR = 0
                    End If

                    KaRank = (1 - Math.Sin(FR)) / (1 + Math.Sin(FR))
                    KaCoul = ((Math.Cos(FR) * Math.Cos(FR)) / (Math.Cos(DFR) * ((1 + Math.Sqrt((Math.Sin(DFR + FR) * Math.Sin(FR)) / (Math.Cos(DFR)))) ^ 2)))
                    ' Coulomb coefficient with wall inclination and wall friction, and with the
                    ' surface angle written as 0. For Bwall = 90 deg, DFR = 0 and FR = 30 deg it
                    ' gives 0.75 / (1 + 0.5)^2 = 0.333. At very small Bwall the square-root
                    ' argument can become negative and yield NaN, which the next block handles.
                    KaCoulWall = ((Math.Sin(Bwall + FR) * Math.Sin(Bwall + FR)) / (Math.Sin(Bwall) * Math.Sin(Bwall) * Math.Sin(Bwall - DFR) * ((1 + Math.Sqrt((Math.Sin(FR + DFR) * Math.Sin(FR - 0)) / (Math.Sin(Bwall - DFR) * Math.Sin(Bwall + 0))))) ^ 2))
                    If Math.Abs(Bwall) <= 12 / 60 And Math.Round(Bwall, 3) <> 0 Then
                        If Double.IsNaN(KaCoulWall) = True Then
                            KaCoulWall = KaCoul * Math.Sin(Math.Abs(Bwall))
                            KaCoul_With_DFR = 1
                        End If
                    ElseIf Math.Round(Bwall, 3) = 0 Then
                        KaCoulWall = 0
                    End If
                    Ka = KaCoulWall * KaCoul_With_DFR
                    DELTAc = (2 * MyW.SpRJ(i).c(MyN)) * ((Ka / (Math.Sqrt(KaRank))) - Math.Sqrt(Ka))
                    MyW.SpRJ(i).Sa(MyN) = Math.Max(Salfa * Ka / KaRank + DELTAc, 0)
                    If Salfa = 0 Then
                        MyW.SpRJ(i).R(MyN) = R * Ka / KaRank
                    Else
                        MyW.SpRJ(i).R(MyN) = R * MyW.SpRJ(i).Sa(MyN) / Salfa
                    End If
                    If LastSoil <> MyW.SpRJ(i).SoilIndex(MyN) Then
                        tempECHO = tempECHO & vbCrLf
                        tempECHO = tempECHO & MySpaceS & "Soil type for left springs: " & Soils.Item(MyW.SpRJ(i).SoilIndex(MyN)).Name & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Soil Friction: FR = " & Math.Round(FR * 180 / Math.PI, 2) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Wall Friction: DFR = " & Math.Round(DFR * 180 / Math.PI, 2) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Rankine Method: Ka= (1 - Sin(FR)) / (1 + Sin(FR)) = " & Math.Round(KaRank, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with no wall inclination: Ka= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 + Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Math.Round(KaCoul, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Coulomb Method with wall inclination,  wall friction and no surface inclination: Ka= (Sin(Bwall + FR) * Sin(Bwall + FR)) / (Sin(Bwall) * Sin(Bwall) * Sin(Bwall - DFR) * (1 + Sqrt(Sin(FR + DFR) * Sin(FR - aSUR) / (Sin(Bwall - DFR) * Sin(Bwall + aSUR))))= " & Math.Round(KaCoulWall, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Wall inclination Angle B = " & Math.Round((180 * Bwall) / (Math.PI), 3) & " deg" & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Horizontal component: Ka = kCoul * Sin(B - DFR) = " & Math.Round(Ka, 3) & vbCrLf
                        tempECHO = tempECHO & MySpaceS & vbTab & " Correction of cohesion: C = 2 * C * (kCoul / Sqrt(kRank) - Sqrt(kCoul))= " & Math.Round(DELTAc, 3) & vbCrLf
                        LastSoil = MyW.SpRJ(i).SoilIndex(MyN)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the active wall friction angle in radians for the wall instance. DFrictionType 0
    ''' gives 0, 1 takes a percentage of FR, and 2 converts a value given in degrees. Any other type
    ''' leaves the function at its default return value of 0.
    ''' </summary>
    Public Function Return_ActiveWallFrictionDeltaRAD(ByRef MyW As MOD_WallResults.WallInstance, ByRef FR As Double) As Double
        ' OptUseDifferentActiveDelta switches to a separate pair of active-side inputs (DFR_AP,
        ' DFR_A) in place of DFRP and DFR.
        If MyW.OptUseDifferentActiveDelta = True Then
            Select Case MyW.DFrictionType
                Case 0
                    Return_ActiveWallFrictionDeltaRAD = 0
                Case 1
                    ' Percentage of the soil friction angle. For example, 50 with FR = 0.5236 rad
                    ' (30 deg) gives 0.2618 rad (15 deg).
                    Return_ActiveWallFrictionDeltaRAD = (MyW.DFR_AP * FR) / 100
                Case 2
                    ' Degrees to radians. For example, 20 deg gives about 0.349 rad.
                    Return_ActiveWallFrictionDeltaRAD = (MyW.DFR_A * Math.PI) / (180)
            End Select
        Else
            Select Case MyW.DFrictionType
                Case 0
                    Return_ActiveWallFrictionDeltaRAD = 0
                Case 1
                    Return_ActiveWallFrictionDeltaRAD = (MyW.DFRP * FR) / 100
                Case 2
                    Return_ActiveWallFrictionDeltaRAD = (MyW.DFR * Math.PI) / (180)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Replaces R on every spring end of one side with an apparent pressure: R1 above the water
    ''' elevation, R2 below it, and 0 at and above the surface node iSUR. It also writes both values
    ''' to the echo and to the XML result. Sa is not changed here.
    ''' </summary>
    Public Sub Drive_TwoStep(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef H As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim i As Integer
        Dim R1 As Double, R2 As Double, TempToe As Double, Elev As Double, ELew As Double


        ' Both pressures scale linearly with the excavation depth. For example, RM1 = 0.2 and H =
        ' 10 give R1 = 2.0.
        R1 = ST.Drive_TwoStep_RM1 * H
        R2 = ST.Drive_TwoStep_RM2 * H

        tempECHO = tempECHO & MySpaceS & "* Driving earth pressures calculated with Two step rectangular apparent earth pressure diagram." & vbCrLf
        tempECHO = tempECHO & MySpaceS & "*     Earth pressures above water set to s1 = RM1 x H = " & Math.Round(ST.Drive_TwoStep_RM1, 5) & " x " & Math.Round(H, 4) & " = " & Math.Round(R1, 4) & vbCrLf
        tempECHO = tempECHO & MySpaceS & "*     Earth pressures below water set to s1 = RM2 x H = " & Math.Round(ST.Drive_TwoStep_RM2, 5) & " x " & Math.Round(H, 4) & " = " & Math.Round(R2, 4) & vbCrLf

        ' The XML entries mirror the echo lines, rounded to the same places, with MyI's length and
        ' stress units attached.
        With MyXML
            .Add_SimpleText("Driving earth pressures calculated with Two step rectangular apparent earth pressure diagram.")
            .Add_SimpleEqual("Excavation depth H", "excavation", Math.Round(H, 3), MyI.UnitL)
            .Add_TwoParameterMultiply("Earth pressure above water table " & GREEK_Sigma, "h.1", Math.Round(ST.Drive_TwoStep_RM1, 5), "", "H", "excavation", Math.Round(R1, 4), MyI.UnitS)
            .Add_TwoParameterMultiply("Earth pressure below water table " & GREEK_Sigma, "h.2", Math.Round(ST.Drive_TwoStep_RM2, 5), "", "H", "excavation", Math.Round(R2, 4), MyI.UnitS)
        End With


        ' The left side compares node elevations with TempToe and the right side with ELew, both
        ' obtained from this call at the wall's x position.
        ST.GetLeftRightWaterElev(TempToe, ELew, MyW.RES.x)
        If DR_Side = -1 Then
            Elev = TempToe

            ' Nodes from the top down to iSUR inclusive get zero pressure. The loop below
            ' overwrites node iSUR again, so its final values come from the reset after that loop.
            For i = 0 To MyW.RES.iSUR(MyN)
                MyW.SpLI(i).R(MyN) = 0
                MyW.SpLJ(i).R(MyN) = 0
            Next

            For i = MyW.RES.iSUR(MyN) To MyW.Nd
                If MyW.RES.EL(i) > Elev Then
                    MyW.SpLI(i).R(MyN) = R1
                    MyW.SpLJ(i).R(MyN) = R1
                End If
                If MyW.RES.EL(i) = Elev Then
                    MyW.SpLI(i).R(MyN) = R1
                    MyW.SpLJ(i).R(MyN) = R2
                End If
                If MyW.RES.EL(i) < Elev Then
                    MyW.SpLI(i).R(MyN) = R2
                    MyW.SpLJ(i).R(MyN) = R2
                End If
            Next

            i = MyW.RES.iSUR(MyN)
            MyW.SpLI(i).R(MyN) = 0
            i = MyW.Nd
            MyW.SpLJ(i).R(MyN) = 0


        Else

            ' Right side: the same zoning as the left side, using ELew as the elevation and
            ' writing into SpRI/SpRJ.
            Elev = ELew

            For i = 0 To MyW.RES.iSUR(MyN)
                MyW.SpRI(i).R(MyN) = 0
                MyW.SpRJ(i).R(MyN) = 0
            Next

            For i = MyW.RES.iSUR(MyN) To MyW.Nd
                If MyW.RES.EL(i) > Elev Then
                    MyW.SpRI(i).R(MyN) = R1
                    MyW.SpRJ(i).R(MyN) = R1
                End If
                If MyW.RES.EL(i) = Elev Then
                    MyW.SpRI(i).R(MyN) = R1
                    MyW.SpRJ(i).R(MyN) = R2
                End If
                If MyW.RES.EL(i) < Elev Then
                    MyW.SpRI(i).R(MyN) = R2
                    MyW.SpRJ(i).R(MyN) = R2
                End If
            Next

            i = MyW.RES.iSUR(MyN)
            MyW.SpRI(i).R(MyN) = 0
            i = MyW.Nd
            MyW.SpRJ(i).R(MyN) = 0
        End If

    End Sub


End Module

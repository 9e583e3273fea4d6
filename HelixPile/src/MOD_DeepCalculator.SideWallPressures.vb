' Computes lateral soil pressures on a footing's side walls, stage by stage. The stage-looping
' SetPileCapSideWallPressures sets standard spring properties once for every wall result, then
' runs the per-stage overload for each stage. That overload computes strip surcharges, water
' pressures and vertical stresses. It then derives active, at-rest and passive pressures, adds
' seismic pressures and finally scales them by the stage's soil-code factors. The Drive_* and
' Resist_Kp helpers copy one of those stored pressures into each spring's R for a chosen stage and
' wall side, using SpLI/SpLJ for side -1 and SpRI/SpRJ for side 1.
Option Strict Off
Option Explicit On
Imports HelixPile.Enumerations
Imports HelixPile.LoadEnums
Imports DevExpress.XtraReports.Native

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Returns the direction of the stage's resultant horizontal load, taken from the footing's
        ''' X and Y load components for stage MyN.
        ''' </summary>
        Public Shared Function GetFootingLoadingDirection(ByRef F As Footing, ByRef MyN As Integer) As Double
            Dim nnn As New NODE(False)
            Dim ResultantLoadX As Double = F.GetLoadX(MyN, True)
            Dim ResultantLoadY As Double = F.GetLoadY(MyN, True)

            ' With no horizontal load there is no direction to measure, so 0 is returned instead
            ' of calling the angle routine with a zero vector.
            If ResultantLoadX = 0.0# And ResultantLoadY = 0.0# Then
                Return 0.0#
            End If

            Dim zx As Double = 0.0#
            Dim zy As Double = 0.0#
            Return Mod_Math.FindAnglefromX(ResultantLoadX, ResultantLoadY, zx, zy)

        End Function

        ''' <summary>
        ''' Builds a boring and a stage list, then sets soil spring strengths for every wall result
        ''' of every side wall. Stages run from 0 to GetNumberOfStages inclusive, so the list holds
        ''' GetNumberOfStages + 1 entries.
        ''' </summary>
        Public Shared Sub SetUpSideWallSlabSprings(ByRef DS As DesignSection, ByRef F As Footing, ByRef P3 As Project3D_Deep, ByRef MySL As List(Of Soil), ByRef UserSoilCodeIndex1 As General_SoilCode)
            Dim MB As New Boring(False, False)
            Dim myBoring As Boring = P3.Borings(DS.BoringIndex)
            ' The fresh Boring MB is filled from the section's boring, and MB, not the project
            ' entry, is what the set-up calls receive.
            myBoring.CopyTo(MB, False, False)

            Dim mySC As New ScratchWriter
            Dim myStages As New List(Of Stage)
            For i As Integer = 0 To DS.GetNumberOfStages
                myStages.Add(DS.Stages(i))
            Next i

            For Each pw As PerimeterWall In F.SideWalls
                For Each w As WallResults In pw.RES
                    SetUp_SoilSpringStrengths(MB, w, myStages, DS.Water, MySL, UserSoilCodeIndex1, DS, False, 0, DS.UseCustomLineMode, False, mySC, P3.Borings, MySL, P3.SPT_Records, P3.CPTlogs, P3)
                Next
            Next


        End Sub

        ''' <summary>
        ''' Only the SpLI and SpLJ springs of the wall result are updated, and only those active at
        ''' stage MyN; the right-hand arrays keep their current Sa, Sp and So.
        ''' </summary>
        Public Shared Sub GenerateActivePassivePressuresForLeftSideWallResults(ByRef w As WallResults, ByRef MyN As Integer, ByRef DS As DesignSection)
            Dim aSUR As Double

            Dim Lvert As Boolean = True
            ' Lvert is False when the wall's x axis points backwards, with a negative cosine, and
            ' is passed to the surface-angle lookup.
            If Math.Cos(w.RES.xAxisRAD) < 0.0# Then Lvert = False

            aSUR = SurfaceAngle_AtX(MyN, DS.Stages(MyN), Lvert, w.RES.x, Project3D)
            ' Projects the ground surface slope onto the wall direction. For a wall axis at 60
            ' degrees the cosine is 0.5, so a 20 degree surface slope becomes 10 degrees.
            aSUR *= Math.Abs(Math.Cos(w.RES.xAxisRAD))

            For i As Integer = 0 To w.Nd
                If w.SpLI(i).IsActive(MyN) Then
                    SetSoilSpringActiveAtRestPassive(MyN, aSUR, DS.Stages(MyN), w.SpLI(i))
                End If
                If w.SpLJ(i).IsActive(MyN) Then
                    SetSoilSpringActiveAtRestPassive(MyN, aSUR, DS.Stages(MyN), w.SpLJ(i))
                End If
            Next i

        End Sub

        ''' <summary>
        ''' Fills the active, passive and at-rest pressures of one spring for stage MyN from its
        ''' friction angle Fr, cohesion c and vertical stress Sv. The wall is taken as vertical
        ''' (pi/2) with zero wall friction.
        ''' </summary>
        Public Shared Sub SetSoilSpringActiveAtRestPassive(ByRef MyN As Integer, ByRef aSUR As Double, ByRef ST As Stage, ByRef s As SoilSpring)

            Dim angWall As Double = Math.PI / 2.0#
            Dim aWALL As Double = 0.0#

            Dim Ka As Double = Coulomb_Ka(s.Fr(MyN), angWall, aSUR, aWALL, True, True)
            ' The passive coefficient also takes the stage's EQ_ax and EQ_az coefficients; the
            ' active one does not.
            Dim Kp As Double = Lancellota_Kp(s.Fr(MyN), aSUR, aWALL, True, True, ST.EQ_ax, ST.EQ_az)

            ' Active pressure is reduced by cohesion and clamped at zero. For example, with Ka =
            ' 0.333, Sv = 100 and c = 10, the result is 33.3 - 2*10*0.577 = 21.8. A large c gives
            ' 0 rather than a negative value.
            s.Sa(MyN) = Math.Max(Ka * s.Sv(MyN) - 2.0# * s.c(MyN) * Math.Sqrt(Ka), 0.0#)
            ' Cohesion raises passive pressure. For example, with Kp = 3, Sv = 100 and c = 10, the
            ' result is 300 + 34.6 = 334.6.
            s.Sp(MyN) = Kp * s.Sv(MyN) + 2.0# * s.c(MyN) * Math.Sqrt(Kp)
            ' At-rest pressure uses 1 - sin(Fr). Math.Sin works in radians, so Fr must be stored
            ' in radians. A friction angle of 30 degrees gives 0.5 * Sv.
            s.So(MyN) = (1.0# - Math.Sin(s.Fr(MyN))) * s.Sv(MyN)

        End Sub

        ''' <summary>
        ''' Does nothing for stages with EQ_Use off. Otherwise one cloned soil list is shared by
        ''' every wall result handled in this call.
        ''' </summary>
        Public Shared Sub GenerateSeismicPressuresForSideWalls(ByRef F As Footing, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef tempUserCode As General_SoilCode)
            If DS.Stages(MyN).EQ_Use = False Then Exit Sub

            'Create a temporary soil list...
            Dim SL As New List(Of Soil)
            For Each s As Soil In P3.Soils
                SL.Add(s.Clone(False, False))
            Next s

            For Each pw As PerimeterWall In F.SideWalls
                For Each w As WallResults In pw.RES
                    GenerateSeismicPressuresForWallResults(w, MyN, DS, P3, tempUserCode, SL)
                Next
            Next

        End Sub

        Public Shared Sub GenerateSeismicPressuresForWallResults(ByRef w As WallResults, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of Soil))

            ' The boring is chosen at the wall result's own x position for this stage, so walls at
            ' different positions can use different borings.
            Dim MyB As Boring = DS.BoringAtX(w.RES.x, MyN, P3.Soils)
            SeismicWallResultCalculator.Calculate_Seismic_Pres(MyN, w, DS.Stages(MyN), MyB, tempUserCode, False, Nothing, DS, MySoils, False, Nothing, Nothing, P3)

        End Sub

        ''' <summary>
        ''' Entry point for side-wall pressures; it exits at once when the footing does not use side
        ''' walls. Standard spring properties are set once, using the stage-0 temporary soil code,
        ''' before any stage's pressures are computed.
        ''' </summary>
        Public Shared Sub SetPileCapSideWallPressures(ByRef F As Footing, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            If F.UseSideWalls = False Then Exit Sub

            Dim myStages As New List(Of Stage)
            For i As Integer = 0 To DS.GetNumberOfStages
                myStages.Add(DS.Stages(i))
            Next i

            Dim MB As New Boring(False, False)
            Dim myBoring As Boring = P3.Borings(DS.BoringIndex)
            myBoring.CopyTo(MB, False, False)

            'Create a temporary soil list...
            Dim SL As New List(Of Soil)
            For Each s As Soil In P3.Soils
                SL.Add(s.Clone(False, False))
            Next s

            Dim tempUserCode As New General_SoilCode
            DS.Return_TempUserCode(0, tempUserCode)

            For Each pw As PerimeterWall In F.SideWalls
                For Each w As WallResults In pw.RES
                    SetUp_SoilSpringStandardProperties(MB, w, myStages, DS.Water, SL, DS, True, 0, DS.UseCustomLineMode, Nothing, Nothing, P3, tempUserCode)
                Next
            Next

            ' Each stage is processed separately and writes only its own MyN slot in the spring
            ' arrays.
            For nn As Integer = 0 To DS.GetNumberOfStages
                SetPileCapSideWallPressures(F, DS, P3, nn)
            Next nn

        End Sub

        ''' <summary>
        ''' Per-stage pass. It gets a fresh temporary soil code for stage MyN, a fresh boring and a
        ''' fresh soil clone list, so no state carries over from another stage's call. ExWP = 1 and
        ''' useRockline = False are passed to the surcharge routine.
        ''' </summary>
        Public Shared Sub SetPileCapSideWallPressures(ByRef F As Footing, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef MyN As Integer)
            Dim tempUserCode As New General_SoilCode
            DS.Return_TempUserCode(MyN, tempUserCode)

            Dim ExWP As Double = 1.0#
            Dim useRockline As Boolean = False

            Dim MB As New Boring(False, False)
            Dim myBoring As Boring = P3.Borings(DS.BoringIndex)
            myBoring.CopyTo(MB, False, False)

            'Create a temporary soil list...
            Dim SL As New List(Of Soil)
            For Each s As Soil In P3.Soils
                SL.Add(s.Clone(False, False))
            Next s

            CalculateStripSurchargesOnFootingSideWalls(MyN, F, DS, SL, P3, DS.Return_CurrentUserSoilCode, tempUserCode, useRockline, ExWP)
            For Each pw As PerimeterWall In F.SideWalls
                For Each w As WallResults In pw.RES
                    ' Runs before GenerateActivePassivePressuresForLeftSideWallResults for the
                    ' same wall result, which reads each spring's Sv for this stage.
                    CalculateLEM_WaterPressuresAndVerticalStresses(MyN, w, DS, DS.Stages(MyN), DS.Water, MB, SL, tempUserCode, DS.UseCustomLineMode, 0, DS.ProjectInfo, Nothing, Nothing, P3)
                    GenerateActivePassivePressuresForLeftSideWallResults(w, MyN, DS)
                Next
            Next

            GenerateSeismicPressuresForSideWalls(F, MyN, DS, P3, tempUserCode)
            ' Soil-code factors are applied last, after the static and seismic steps, and they act
            ' on all four spring arrays of every wall result.
            AdjustSideWallPressuresForSoilCode(MyN, F, tempUserCode)

        End Sub

        ''' <summary>
        ''' Factors come from the first entry, S(0), of the stage's soil code. Passive pressures are
        ''' divided by F_RES, and active and at-rest pressures are multiplied by F_DriveEarth. A
        ''' factor of exactly 1 skips its step.
        ''' </summary>
        Public Shared Sub AdjustSideWallPressuresForSoilCode(ByRef MyN As Integer, ByRef F As Footing, ByRef tempUserCode As General_SoilCode)

            'Passive soil pressures...
            Dim FS_RES As Double = tempUserCode.S(0).F_RES
            If FS_RES <> 1.0# Then
                AdjustPassiveSoilPressuresDueToSoilCodeFooting(MyN, F, FS_RES)
            End If

            'Active soil pressures...
            Dim FS_DR As Double = tempUserCode.S(0).F_DriveEarth
            If FS_DR <> 1.0# Then
                ' Active and at-rest pressures share the same driving factor. For example,
                ' F_DriveEarth = 1.25 turns Sa = 20 into 25 and So = 50 into 62.5.
                AdjustActiveSoilPressuresDueToSoilCodeFooting(MyN, F, FS_DR)
                AdjustAtRestSoilPressuresDueToSoilCodeFooting(MyN, F, FS_DR)
            End If

        End Sub

        Public Shared Sub AdjustPassiveSoilPressuresDueToSoilCodeFooting(ByRef MyN As Integer, ByRef F As Footing, ByRef FS_RES As Double)
            Dim LF As Double
            If FS_RES <> 1.0# Then
                ' Passive pressure is divided, not multiplied. For example, F_RES = 1.5 gives LF =
                ' 0.667, so Sp = 300 becomes 200. A zero FS_RES gives LF = Infinity under Double
                ' arithmetic rather than an exception.
                LF = 1 / FS_RES
                For Each pw As PerimeterWall In F.SideWalls
                    For Each w As WallResults In pw.RES
                        AdjustPassiveSoilPressuresDueToSoilCodeSoilSprings(w, MyN, LF)
                    Next
                Next
            End If
        End Sub

        Public Shared Sub AdjustPassiveSoilPressuresDueToSoilCodeSoilSprings(ByRef w As WallResults, ByRef MyN As Integer, ByRef LF As Double)
            ' Scales the stage-MyN passive value of every spring on both sides, whether the spring
            ' is active or not.
            For i As Integer = 0 To w.GetNd
                w.SpLI(i).Sp(MyN) *= LF
                w.SpLJ(i).Sp(MyN) *= LF
                w.SpRI(i).Sp(MyN) *= LF
                w.SpRJ(i).Sp(MyN) *= LF
            Next i

        End Sub

        Public Shared Sub AdjustActiveSoilPressuresDueToSoilCodeFooting(ByRef MyN As Integer, ByRef F As Footing, ByRef FS_DR As Double)

            If FS_DR <> 1.0# Then
                For Each pw As PerimeterWall In F.SideWalls
                    For Each w As WallResults In pw.RES
                        AdjustActiveSoilPressuresDueToSoilCodeSoilSprings(w, MyN, FS_DR)
                    Next
                Next
            End If

        End Sub

        Public Shared Sub AdjustActiveSoilPressuresDueToSoilCodeSoilSprings(ByRef w As WallResults, ByRef MyN As Integer, ByRef LF As Double)
            ' Applies the driving factor to the stage-MyN active value of all four spring arrays.
            For i As Integer = 0 To w.GetNd
                w.SpLI(i).Sa(MyN) *= LF
                w.SpLJ(i).Sa(MyN) *= LF
                w.SpRI(i).Sa(MyN) *= LF
                w.SpRJ(i).Sa(MyN) *= LF
            Next i

        End Sub

        Public Shared Sub AdjustAtRestSoilPressuresDueToSoilCodeFooting(ByRef MyN As Integer, ByRef F As Footing, ByRef FS_DR As Double)

            If FS_DR <> 1.0# Then
                For Each pw As PerimeterWall In F.SideWalls
                    For Each w As WallResults In pw.RES
                        AdjustAtRestSoilPressuresDueToSoilCodeSoilSprings(w, MyN, FS_DR)
                    Next
                Next
            End If

        End Sub

        Public Shared Sub AdjustAtRestSoilPressuresDueToSoilCodeSoilSprings(ByRef w As WallResults, ByRef MyN As Integer, ByRef LF As Double)
            ' Applies the driving factor to the stage-MyN at-rest value of all four spring arrays.
            For i As Integer = 0 To w.GetNd
                w.SpLI(i).So(MyN) *= LF
                w.SpLJ(i).So(MyN) *= LF
                w.SpRI(i).So(MyN) *= LF
                w.SpRJ(i).So(MyN) *= LF
            Next i

        End Sub

        ''' <summary>
        ''' Sets R to a blend between active and at-rest pressure: Sa + RAT_KaKo*(So - Sa). For
        ''' example, Sa = 20 and So = 50 give 20 at ratio 0, 35 at 0.5 and 50 at 1. Side values
        ''' other than -1 or 1 change nothing.
        ''' </summary>
        Public Shared Sub Drive_KaKo(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef RAT_KaKo As Double)
            Dim i As Integer

            If MySide = -1 Then
                For i = 0 To MyW.ND
                    ' CInt(True) is -1 in Visual Basic, so inactive springs get 0 and active ones
                    ' get the negated value. Math.Abs then restores the sign.
                    MyW.SpLI(i).R(MyN) = Math.Abs((MyW.SpLI(i).Sa(MyN) + RAT_KaKo * (MyW.SpLI(i).So(MyN) - MyW.SpLI(i).Sa(MyN))) * (CInt(MyW.SpLI(i).IsActive(MyN))))
                    MyW.SpLJ(i).R(MyN) = Math.Abs((MyW.SpLJ(i).Sa(MyN) + RAT_KaKo * (MyW.SpLJ(i).So(MyN) - MyW.SpLJ(i).Sa(MyN))) * (CInt(MyW.SpLJ(i).IsActive(MyN))))
                Next i
                ' The J spring at the last node ND is always zeroed after the loop.
                MyW.SpLJ(MyW.ND).R(MyN) = 0.0#
            End If

            If MySide = 1 Then
                For i = 0 To MyW.ND
                    MyW.SpRI(i).R(MyN) = Math.Abs((MyW.SpRI(i).Sa(MyN) + RAT_KaKo * (MyW.SpRI(i).So(MyN) - MyW.SpRI(i).Sa(MyN))) * (CInt(MyW.SpRI(i).IsActive(MyN))))
                    MyW.SpRJ(i).R(MyN) = Math.Abs((MyW.SpRJ(i).Sa(MyN) + RAT_KaKo * (MyW.SpRJ(i).So(MyN) - MyW.SpRJ(i).Sa(MyN))) * (CInt(MyW.SpRJ(i).IsActive(MyN))))
                Next i
                MyW.SpRJ(MyW.ND).R(MyN) = 0.0#
            End If

        End Sub

        ''' <summary>
        ''' Scales the R values already stored for stage MyN, so it must follow a call that filled
        ''' R. Unlike the other helpers, it does not check IsActive.
        ''' </summary>
        Public Shared Sub Drive_KaMult(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef LF As Double)
            Dim i As Integer

            If MySide = -1 Then
                For i = 0 To MyW.ND
                    MyW.SpLI(i).R(MyN) = Math.Abs(LF * MyW.SpLI(i).R(MyN))
                    MyW.SpLJ(i).R(MyN) = Math.Abs(LF * MyW.SpLJ(i).R(MyN))
                Next i
                MyW.SpLJ(MyW.ND).R(MyN) = 0.0#
            End If

            If MySide = 1 Then
                For i = 0 To MyW.ND
                    MyW.SpRI(i).R(MyN) = Math.Abs(LF * MyW.SpRI(i).R(MyN))
                    MyW.SpRJ(i).R(MyN) = Math.Abs(LF * MyW.SpRJ(i).R(MyN))
                Next i
                MyW.SpRJ(MyW.ND).R(MyN) = 0.0#
            End If

        End Sub

        ''' <summary>
        ''' Writes the at-rest pressure into R for every active spring on the chosen side, using the
        ''' same sign handling as Drive_KaKo.
        ''' </summary>
        Public Shared Sub Drive_Ko(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer)
            Dim i As Integer

            If MySide = -1 Then
                For i = 0 To MyW.ND
                    MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).So(MyN) * (CInt(MyW.SpLI(i).IsActive(MyN))))
                    MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).So(MyN) * (CInt(MyW.SpLJ(i).IsActive(MyN))))
                Next i
                MyW.SpLJ(MyW.ND).R(MyN) = 0.0#
            End If

            If MySide = 1 Then
                For i = 0 To MyW.ND
                    MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).So(MyN) * (CInt(MyW.SpRI(i).IsActive(MyN))))
                    MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).So(MyN) * (CInt(MyW.SpRJ(i).IsActive(MyN))))
                Next i
                MyW.SpRJ(MyW.ND).R(MyN) = 0.0#
            End If

        End Sub

        ''' <summary>
        ''' Writes the active pressure into R for every active spring on the chosen side.
        ''' </summary>
        Public Shared Sub Drive_Ka(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer)
            Dim i As Integer

            If MySide = -1 Then
                For i = 0 To MyW.ND
                    MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sa(MyN) * (CInt(MyW.SpLI(i).IsActive(MyN))))
                    MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sa(MyN) * (CInt(MyW.SpLJ(i).IsActive(MyN))))
                Next i
                MyW.SpLJ(MyW.ND).R(MyN) = 0.0#
            End If

            If MySide = 1 Then
                For i = 0 To MyW.ND
                    MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sa(MyN) * (CInt(MyW.SpRI(i).IsActive(MyN))))
                    MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sa(MyN) * (CInt(MyW.SpRJ(i).IsActive(MyN))))
                Next i
                MyW.SpRJ(MyW.ND).R(MyN) = 0.0#
            End If

        End Sub

        Public Shared Sub Drive_Ka(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef Itop As Integer, ByRef Ibot As Integer)
            Dim i As Integer

            If MySide = -1 Then
                i = Itop
                MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sa(MyN) * (CInt(MyW.SpLJ(i).IsActive(MyN))))

                For i = Itop + 1 To Ibot - 1
                    MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sa(MyN) * (CInt(MyW.SpLI(i).IsActive(MyN))))
                    MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sa(MyN) * (CInt(MyW.SpLJ(i).IsActive(MyN))))
                Next i

                i = Ibot
                MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sa(MyN) * (CInt(MyW.SpLI(i).IsActive(MyN))))

                ' The last J spring is zeroed only when Ibot is the final elevation index, so a
                ' partial range leaves the springs below it untouched.
                If MyW.RES.EL.GetUpperBound(0) = Ibot Then MyW.SpLJ(MyW.ND).R(MyN) = 0.0#
            End If

            If MySide = 1 Then
                i = Itop
                MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sa(MyN) * (CInt(MyW.SpRJ(i).IsActive(MyN))))

                For i = Itop + 1 To Ibot - 1
                    MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sa(MyN) * (CInt(MyW.SpRI(i).IsActive(MyN))))
                    MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sa(MyN) * (CInt(MyW.SpRJ(i).IsActive(MyN))))
                Next i

                i = Ibot
                MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sa(MyN) * (CInt(MyW.SpRI(i).IsActive(MyN))))

                If MyW.RES.EL.GetUpperBound(0) = Ibot Then MyW.SpRJ(MyW.ND).R(MyN) = 0.0#
            End If

        End Sub

        ''' <summary>
        ''' Same node range as the ranged Drive_Ka, but it writes passive pressure Sp.
        ''' </summary>
        Public Shared Sub Resist_Kp(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MySide As Integer, ByRef Itop As Integer, ByRef Ibot As Integer)
            Dim i As Integer

            If MySide = -1 Then
                i = Itop
                MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sp(MyN) * (CInt(MyW.SpLJ(i).IsActive(MyN))))

                For i = Itop + 1 To Ibot - 1
                    MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sp(MyN) * (CInt(MyW.SpLI(i).IsActive(MyN))))
                    MyW.SpLJ(i).R(MyN) = Math.Abs(MyW.SpLJ(i).Sp(MyN) * (CInt(MyW.SpLJ(i).IsActive(MyN))))
                Next i

                i = Ibot
                MyW.SpLI(i).R(MyN) = Math.Abs(MyW.SpLI(i).Sp(MyN) * (CInt(MyW.SpLI(i).IsActive(MyN))))


                ' Unlike the ranged Drive_Ka, the J spring at ND is zeroed here whatever Ibot is.
                MyW.SpLJ(MyW.ND).R(MyN) = 0.0#
            End If

            If MySide = 1 Then
                i = Itop
                MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sp(MyN) * (CInt(MyW.SpRJ(i).IsActive(MyN))))

                For i = Itop + 1 To Ibot - 1
                    MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sp(MyN) * (CInt(MyW.SpRI(i).IsActive(MyN))))
                    MyW.SpRJ(i).R(MyN) = Math.Abs(MyW.SpRJ(i).Sp(MyN) * (CInt(MyW.SpRJ(i).IsActive(MyN))))
                Next i

                i = Ibot
                MyW.SpRI(i).R(MyN) = Math.Abs(MyW.SpRI(i).Sp(MyN) * (CInt(MyW.SpRI(i).IsActive(MyN))))

                MyW.SpRJ(MyW.ND).R(MyN) = 0.0#
            End If

        End Sub

    End Class


End Module

' Computes vertical stress at elevation Y and offset X by summing boring layer unit weights
' between a ground-surface elevation HT and Y, using gt below the water elevation ELW and gd above
' it, scaling by the project's ConvG, subtracting the pore pressure u, and optionally adding water
' above the surface, field surcharges or an RT wall section load. The public SVE overloads only
' pick the boring and the stage, then hand off to an SVE_BASE variant. The boring is used as
' given, generated from the first layer line, or a zone-adjusted temporary one. The SVE_BASE
' variants differ mainly in how they get HT from the Y_Surface family, which interpolates a
' stage's SurfaceL and SurfaceR polylines with or without a wall between them. The SurfaceAngle
' routines reuse those elevations to return slopes as Atan of rise over run, and
' SVE_DifferenceDueToStoneColumn separately sums a per-slice unit-weight change along a stone
' column.
Option Explicit On



Module MOD_SVE

    ''' <summary>
    ''' Returns the stress change at elevation z caused by a stone column whose top is o.z and
    ''' bottom o.z - o.L. The part of the column above z, capped at zSUR and o.z, is cut into slices
    ''' at layer tops and at ELwat. For each slice the native and column soil unit weights are
    ''' blended by Soil.AdjustProperty with the column's effect ratio, and thickness times (blend
    ''' minus native) is summed, then scaled by MyI.ConvG.
    ''' </summary>
    Public Function SVE_DifferenceDueToStoneColumn(ByRef MyN As Integer, ByRef B As MOD_BoringClass.Boring, ByRef zSUR As Double, ByRef ELwat As Double,
                                                   ByRef o As StoneColumn, ByRef z As Double, ByRef MySoils As List(Of Soil),
                                                   ByRef MyI As ProjectInformation) As Double

        ' z at or above zSUR, z at or above the column top, or a column bottom at or above zSUR
        ' all leave no column length under the surface above z, so the difference is zero.
        If (z >= zSUR) Then Return 0.0#
        If (z >= o.z) Then Return 0.0#
        If (o.z - o.L >= zSUR) Then Return 0.0#

        Dim EL As New List(Of Double)
        Dim Liq As New List(Of Integer)
        With B
            Dim ZNegInd%
            ' LayerIndexAtEL gives the boring positions holding the capped column top and the
            ' column bottom; only layers from ZNegInd to ZToInd can supply slice boundaries.
            ZNegInd = LayerIndexAtEL(B, Math.Min(o.z, zSUR))
            Dim ZToInd%
            ZToInd = LayerIndexAtEL(B, Math.Min(o.z - o.L, zSUR))

            Dim EB#, EZ#
            ' EB is the column bottom elevation; the lowest slice boundary is the higher of EB and
            ' z, so no slice extends below either.
            EB = o.z - o.L

            ' EL collects slice boundaries from the top downward, each layer top capped at o.z and
            ' zSUR and kept only between z and the column bottom EB. Liq holds, at the same position, the
            ' layer index of the slice below each boundary. Contains keeps equal elevations from
            ' producing zero-thickness slices.
            For i = ZNegInd To ZToInd
                Dim zp#
                ' Example: a layer top at 12 with o.z = 10 and zSUR = 8 gives zp = 8, so the first
                ' boundary sits at the surface.
                zp = Math.Min(Math.Min(B.MyLayers(i).EL, o.z), zSUR)
                If (zp >= z And zp > EB) Then
                    If (Not EL.Contains(zp)) Then
                        EL.Add(zp)
                        Liq.Add(B.MyLayers(i).LayerIndx)
                    End If
                End If
            Next
            ' Closes the slice list with the higher of EB and z. Its Liq entry is never read by
            ' the stress loop, which only reads Liq(k) for k up to Count - 2, the slice below
            ' boundary k.
            If (Not EL.Contains(Math.Max(EB, z))) Then
                EL.Add(Math.Max(EB, z))
                Liq.Add(B.MyLayers(ZToInd).LayerIndx)
            End If
        End With
        ' Fewer than two boundaries leave no slice thickness, so nothing is summed.
        If (EL.Count <= 1) Then Return 0.0#
        ' Water at or above the top boundary needs no split and every slice is then read with gt.
        ' Water at or below the lowest boundary needs none either, and every slice is read with
        ' gd. Only a water level strictly inside the span is inserted as an extra boundary, so no
        ' slice straddles it.
        If (ELwat >= EL.Item(0)) Then

        ElseIf (ELwat > EL.Item(EL.Count - 1) And ELwat < EL.Item(0)) Then
            If (Not EL.Contains(ELwat)) Then
                ' Scans slices from the bottom up for the one containing ELwat and splits it,
                ' copying the layer index of the slice above so both halves keep the same native
                ' soil. Example: EL = [8, 6, 5] and ELwat = 7 match at i = 0, giving EL = [8, 7,
                ' 6, 5] with Liq(1) set to Liq(0).
                For i = EL.Count - 2 To 0 Step -1
                    If (ELwat < EL.Item(i) And ELwat > EL.Item(i + 1)) Then
                        EL.Insert(i + 1, ELwat)
                        Liq.Insert(i + 1, Liq.Item(i))
                        Exit For
                    End If
                Next
            End If
        End If
        Dim DeltaStress# = 0.0#
        Dim SoilIndex%
        ' The column soil is looked up from the column's zone at stage MyN. A negative index means
        ' no soil is assigned, and the difference is taken as zero.
        SoilIndex = o.MyZone.GetSoilIndexAtStage(MyN, 1.0#)
        If (SoilIndex < 0) Then Return 0.0#
        Dim ColumnSoil As soil
        ColumnSoil = MySoils(SoilIndex)
        Dim E#, Gamma_Initial#, Gamma_Final#, ND#, delta_Gamma_effective#, DeltaLayer#, Liq_G#, Liq_Gw#
        ' E is the column's effect ratio, passed unchanged to AdjustProperty for every slice.
        E = o.ReturnEffectRatio
        DeltaLayer = 0.0#
        For k = 0 To EL.Count - 2
            DeltaLayer = EL(k) - EL(k + 1)
            ' Because ELwat is already a boundary, testing the slice's top places the whole slice
            ' above or below water. Above it both the native and the column unit weights use gd,
            ' otherwise gt.
            If (EL(k) > ELwat) Then
                Liq_G = MySoils(Liq(k)).gd
                Liq_Gw = ColumnSoil.gd
            Else
                Liq_G = MySoils(Liq(k)).gt
                Liq_Gw = ColumnSoil.gt
            End If
            Gamma_Initial = Liq_G
            Gamma_Final = Liq_Gw
            ' A slice adds its thickness times the amount by which the AdjustProperty blend
            ' exceeds the native value, so a blend equal to the native weight contributes nothing.
            ' Example: a slice 2 thick whose blend is 1.5 above its native weight adds 3 before
            ' ConvG scaling.
            delta_Gamma_effective = MODsoils.Soil.AdjustProperty(Gamma_Initial, Gamma_Final, E)
            DeltaStress = DeltaStress + DeltaLayer * (delta_Gamma_effective - Gamma_Initial)
        Next
        ' Turns the summed unit weight times thickness into stress units with the project's ConvG
        ' factor.
        Dim Stress# = DeltaStress * MyI.ConvG

        Return Stress


    End Function


    ''' <summary>
    ''' Chooses the boring for SVE_BASE. With UseCustomLines a fresh boring is generated at X from
    ''' the design section's first layer line; otherwise MyB is used as given. The stage MyST is
    ''' passed straight through.
    ''' </summary>
    Public Function SVE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                        ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring,
                        ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer,
                        ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef IncludeFieldSurchargesB As Boolean,
                        ByRef UseCustomLines As Boolean, ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean) As Double

        If (UseCustomLines) Then
            Dim tmpB As New MOD_BoringClass.Boring(0, 0)
            ' GenerateEquivalentBoringAtX fills tmpB; this overload passes the Project3D value in
            ' scope rather than a parameter.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, tmpB, MySoils, Project3D)
            Return MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, tmpB, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB)
        Else
            Return MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, MyB, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB)
        End If

    End Function


    ''' <summary>
    ''' Same boring choice as the overload above, but the project comes in as P3. Field surcharges
    ''' are never added, because False is passed to SVE_BASE whatever the caller holds.
    ''' </summary>
    Public Function SVE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                        ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring,
                        ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer,
                        ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection,
                        ByRef UseCustomLines As Boolean, ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        If (UseCustomLines) Then
            Dim tmpB As New MOD_BoringClass.Boring(0, 0)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, tmpB, MySoils, P3)
            Return MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, tmpB, AddWaterAboveY, MyU, MySoils, DS, False)
        Else
            Return MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, MyB, AddWaterAboveY, MyU, MySoils, DS, False)
        End If

    End Function


    ''' <summary>
    ''' Takes the stage from DS.Stages(MyN) instead of a stage argument. Anything that throws inside
    ''' the call returns 0.0, so a failure cannot be told apart from zero stress.
    ''' </summary>
    Public Function SVE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                        ByRef MyB As MOD_BoringClass.Boring,
                        ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer,
                        ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef IncludeFieldSurchargesB As Boolean,
                        ByRef UseCustomLineMode As Boolean, ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        If (UseCustomLineMode) Then
            Dim tmpB As New MOD_BoringClass.Boring(0, 0)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, tmpB, MySoils, P3)
            Try
                Return MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Stages(MyN), tmpB, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB)
            Catch ex As Exception
                Return 0.0#
            End Try
        Else
            Try
                Return MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Stages(MyN), MyB, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB)
            Catch ex As Exception
                Return 0.0#
            End Try
        End If

    End Function

    ''' <summary>
    ''' Vertical stress at (X, Y) for stage MyST, with HT from the left surface polyline. Unit
    ''' weights are read from MySoils through each layer's LayerIndx and summed from HT to Y, gt
    ''' below ELW and gd above it. The sum is multiplied by ConvG and u is subtracted. Water above
    ''' the surface and field surcharges are added afterwards when their flags allow.
    ''' </summary>
    Public Function SVE_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                             ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring,
                             ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer,
                             ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef IncludeFieldSurchargesB As Boolean) As Double

        Dim sum_H As Double
        Dim sumrg As Double
        Dim sum_R As Double
        Dim HT As Double
        Dim i, ER, EY, EU, nL, NSR As Integer
        Dim Sum_R_Neg As Double

        Dim Sum_geff As Double
        Dim ht_geff As Double
        Dim g_eff As Double

        ' ConvG starts at 1000 but is replaced by the project's value before any use.
        Dim ConvG As Double = 1000.0#

        '***********************************
        'PROJECT INIZIO -> DS.ProjectInfo.ConvG
        ConvG = DS.ProjectInfo.ConvG
        '***********************************


        nL = MyB.Nlayers
        ' HT comes from Y_SurfaceNoWalls, so only the left polyline is read even where the stage
        ' has a right one.
        HT = Y_SurfaceNoWalls(MyN, X, MyST)


        ' A point at or above the surface has zero soil stress. The water block further down can
        ' still add a column when Y equals HT.
        If (Y >= HT) Then
            sum_H = 0.0#
        Else
            If (nL = 1) Then
                ' Single-layer case: a full gt column from HT to Y, then gt - gd is removed for
                ' the part above water. Example with HT = 10, Y = 4, ELW = 7, gt = 20, gd = 18 and
                ' ConvG = 1: 6 * 20 = 120, minus 3 * 2, gives 114. That equals 3 * 18 above water
                ' plus 3 * 20 below.
                sum_H = (HT - Y) * MySoils(MyB.MyLayers(1).LayerIndx).gt * ConvG
                If (ELW < HT And Y < ELW) Then
                    sum_H = sum_H - (HT - ELW) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If

                ' With water below Y, the whole column from HT to Y uses gd. The two tests exclude
                ' each other. ELW equal to Y, or ELW at or above HT, triggers neither, so the
                ' column stays at gt.
                If (ELW < Y) Then
                    sum_H = sum_H - (HT - Y) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If
                ' u is subtracted after ConvG scaling, so it must already be in stress units.
                sum_H = sum_H - u

            Else
                ' ER, EY and EU end as the last layer whose top is at or above HT, above Y and
                ' above ELW. With tops falling as the index rises, these are the layers holding
                ' the surface, the point and the water level. Each stays 1 when no layer top
                ' qualifies.
                ER = 1
                EY = 1
                EU = 1
                For i = 1 To nL
                    If (HT <= MyB.EL(i)) Then ER = i
                    If (Y < MyB.EL(i)) Then EY = i
                    If (ELW < MyB.EL(i)) Then EU = i
                Next

                sum_H = 0.0#
                'Calculate the contribution per unit area of soil layers that are under the excavation level
                If (EY > 1) Then
                    ' Sums gt from the boring top EL(1) down to Y: whole layers above EY, then the
                    ' partial thickness of EY. Example: tops 10, 6 and 2 with Y = 4 give EY = 2
                    ' and a sum of 4 * gt1 + 2 * gt2.
                    For i = 1 To EY - 1
                        sum_H = sum_H + (MyB.EL(i) - MyB.EL(i + 1)) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                    Next
                    sum_H = sum_H + (MyB.EL(EY) - Y) * MySoils(MyB.MyLayers(EY).LayerIndx).gt
                Else
                    sum_H = sum_H + (MyB.EL(EY) - Y) * MySoils(MyB.MyLayers(EY).LayerIndx).gt
                End If

                'Add the contribution of the level from sur von till the top of the soil profile
                If (HT > MyB.EL(1)) Then
                    ' A surface above the boring top is filled with layer 1's gt, so raised ground
                    ' counts as the first soil.
                    sum_H = sum_H + (HT - MyB.EL(1)) * MySoils(MyB.MyLayers(1).LayerIndx).gt
                End If

                'Subtract the part between the natural surface and the excavation level
                Sum_R_Neg = 0.0#
                ' With the surface below the boring top, the gt weight between EL(1) and HT is
                ' built like the Y sum and removed. That leaves gt counted only from HT down to Y.
                If (HT < MyB.EL(1)) Then
                    If (ER > 1) Then
                        For i = 1 To ER - 1
                            Sum_R_Neg = Sum_R_Neg + (MyB.EL(i) - MyB.EL(i + 1)) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                        Next
                        Sum_R_Neg = Sum_R_Neg + (MyB.EL(ER) - HT) * MySoils(MyB.MyLayers(ER).LayerIndx).gt
                    Else
                        Sum_R_Neg = Sum_R_Neg + (MyB.EL(ER) - HT) * MySoils(MyB.MyLayers(ER).LayerIndx).gt
                    End If
                    sum_H = sum_H - Sum_R_Neg
                End If


                Sum_geff = 0.0#
                ' Sum_geff gathers (gt - gd) times the thickness of each layer part lying above
                ' ELW, below HT and above Y; subtracting it switches those parts to gd. It stays
                ' zero when water is at or above the surface, so every part then keeps gt.
                If (ELW < HT And Y < HT) Then
                    NSR = MyB.Nlayers
                    For i = 1 To EU
                        If (i < NSR) Then
                            ' Each layer part is clipped to its own top and the next top, to HT
                            ' from above, and to ELW and Y from below; a negative result means no
                            ' overlap. Example: a layer from 6 to 2 with HT = 10, ELW = 3 and Y =
                            ' 1 gives Min(6, 10) - Max(3, 2, 1) = 3.
                            g_eff = Math.Min(MyB.EL(i), HT) - Math.Max(Math.Max(ELW, MyB.EL(i + 1)), Y)
                        Else
                            ' The deepest layer has no lower top, so only ELW and Y bound it from
                            ' below.
                            g_eff = Math.Min(MyB.EL(i), HT) - Math.Max(ELW, Y)
                        End If
                        g_eff = Math.Max(g_eff, 0.0#)
                        Sum_geff = Sum_geff + g_eff * (MySoils(MyB.MyLayers(i).LayerIndx).gt - MySoils(MyB.MyLayers(i).LayerIndx).gd)
                    Next

                    If (HT > MyB.EL(1)) Then
                        ' The ground above the boring top is switched to gd as one block, using
                        ' layer 1's weights.
                        Sum_geff = Sum_geff + (HT - MyB.EL(1)) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd)
                    End If

                End If

                sum_H = sum_H - Sum_geff
                ' Only here is the summed unit weight times thickness scaled by ConvG; u is
                ' subtracted after scaling.
                sum_H = sum_H * ConvG - u

            End If
        End If

        If (AddWaterAboveY = True) Then
            ' Water standing above the surface adds (ELW - HT) times DS.Water.g, scaled by ConvG.
            ' A point above the surface gets none, because Y <= HT is required.
            If (ELW > HT And Y <= HT) Then
                sum_H = sum_H + (ELW - HT) * DS.Water.g * ConvG
            End If
        End If

        Dim QFieldSuch As Double
        ' Field surcharges at X come from QfieldSuchargesAtX and are added without ConvG scaling;
        ' a missing Surcharges collection is skipped.
        If (IncludeFieldSurchargesB = True AndAlso DS.Surcharges Is Nothing = False) Then
            QFieldSuch = MOD_DeepCalculator.QfieldSuchargesAtX(MyN, X, DS.Surcharges)
            sum_H = sum_H + QFieldSuch
        End If

        Return sum_H

    End Function

    ''' <summary>
    ''' Same layer summation as SVE_BASE, but for a boring alone. The water unit weight comes from
    ''' waterG, ConvG comes from MyI, and no surcharges are added.
    ''' </summary>
    Public Function SVE_BASE_BORING(ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                             ByRef MyB As MOD_BoringClass.Boring, ByVal AddWaterAboveY As Boolean,
                             ByRef MySoils As List(Of Soil), ByRef MyI As ProjectInformation, ByRef waterG As Double) As Double

        Dim sum_H As Double
        Dim sum_R As Double
        Dim HT As Double
        Dim i, ER, EY, EU, nL, NSR As Integer
        Dim Sum_geff As Double
        Dim ht_geff As Double
        Dim g_eff As Double
        Dim ELR As Double
        Dim ConvG As Double = 1000.0#

        ConvG = MyI.ConvG


        nL = MyB.Nlayers
        ' HT is the top of the boring's first layer, so no stage or wall surface is consulted.
        HT = MyB.MyLayers(1).EL


        If (Y >= HT) Then
            sum_H = 0.0#
            ' For points at or above the top, this negative water column is cancelled by the
            ' positive one added at the end, giving 0 for Y >= HT. Example: HT = 10 and ELW = 12
            ' give -2 * waterG * ConvG here, then +2 * waterG * ConvG later.
            If (AddWaterAboveY = True) Then
                If (ELW > HT) Then
                    sum_H = -(ELW - HT) * waterG * ConvG
                End If
            End If
        Else
            If (nL = 1) Then
                sum_H = (HT - Y) * MySoils(MyB.MyLayers(1).LayerIndx).gt * ConvG
                If (ELW < HT And Y < ELW) Then
                    sum_H = sum_H - (HT - ELW) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If
                If (ELW < Y) Then
                    sum_H = sum_H - (HT - Y) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If
                sum_H = sum_H - u
            Else
                'Determine the indexes of the soil layers above and under the excavation level
                ER = 1
                EY = 1
                EU = 1
                For i = 1 To nL
                    ' Layer tops are read from MyLayers(i).EL here rather than MyB.EL(i).
                    ELR = MyB.MyLayers(i).EL
                    If (HT <= ELR) Then ER = i
                    If (Y < ELR) Then EY = i
                    If (ELW < ELR) Then EU = i
                Next

                sum_H = 0.0#
                'Calculate the contribution per unit area of soil layers that are under the excavation level
                If (EY > 1) Then
                    For i = 1 To EY - 1
                        sum_H = sum_H + (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                    Next
                    sum_H = sum_H + (MyB.MyLayers(EY).EL - Y) * MySoils(MyB.MyLayers(EY).LayerIndx).gt
                Else
                    sum_H = sum_H + (MyB.MyLayers(EY).EL - Y) * MySoils(MyB.MyLayers(EY).LayerIndx).gt
                End If

                'Add the contribution of the level from sur von till the top of the soil profile
                If (HT > MyB.MyLayers(1).EL) Then
                    sum_H = sum_H + (HT - MyB.MyLayers(1).EL) * MySoils(MyB.MyLayers(1).LayerIndx).gt
                End If

                'Subtract the part between the natural surface and the excavation level
                Sum_R = 0.0#
                If (HT < MyB.MyLayers(1).EL) Then
                    If (ER > 1) Then
                        For i = 1 To ER - 1
                            Sum_R = Sum_R + (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                        Next
                        Sum_R = Sum_R + (MyB.MyLayers(ER).EL - HT) * MySoils(MyB.MyLayers(ER).LayerIndx).gt
                    Else
                        Sum_R = Sum_R + (MyB.MyLayers(ER).EL - HT) * MySoils(MyB.MyLayers(ER).LayerIndx).gt
                    End If
                    sum_H = sum_H - Sum_R
                End If

                'Consider the layers under the natural surface and under the water level (in case the natural surface is under the water level
                Sum_geff = 0.0#
                If (ELW < HT And Y < HT) Then
                    NSR = MyB.Nlayers
                    ' Only layers down to EU can hold soil above the water elevation, so the loop
                    ' stops there.
                    For i = 1 To EU
                        If (i < NSR) Then
                            g_eff = Math.Min(MyB.MyLayers(i).EL, HT) - Math.Max(Math.Max(ELW, MyB.MyLayers(i + 1).EL), Y)
                        Else
                            g_eff = Math.Min(MyB.MyLayers(i).EL, HT) - Math.Max(ELW, Y)
                        End If
                        g_eff = Math.Max(g_eff, 0.0#)
                        Sum_geff = Sum_geff + g_eff * (MySoils(MyB.MyLayers(i).LayerIndx).gt - MySoils(MyB.MyLayers(i).LayerIndx).gd)
                    Next

                    If (HT > MyB.MyLayers(1).EL) Then
                        Sum_geff = Sum_geff + (HT - MyB.MyLayers(1).EL) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd)
                    End If

                End If

                sum_H = sum_H - Sum_geff
                sum_H = sum_H * ConvG - u

            End If
        End If

        ' For Y below HT, the full water column above the boring top is added on top of the soil
        ' stress.
        If (AddWaterAboveY = True) Then
            If (ELW > HT) Then
                sum_H = sum_H + (ELW - HT) * waterG * ConvG
            End If
        End If

        Return sum_H

    End Function

    'SVE_RT
    Public Function SVE(ByRef Slabs() As ConcreteSection, ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                        ByRef MyB As MOD_BoringClass.Boring, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer,
                        ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef IncludeFieldSurchargesB As Boolean, ByRef UseCustomLineMode As Boolean,
                        ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        ' Finds the first wall whose staging covers X and routes to an SVE_BASE variant for that
        ' wall's stage MyN. The boring is generated from the first layer line and zone-adjusted,
        ' used as given when there are no soil zones, or filled from MyB into tmpBDS before zone
        ' adjustment. Any exception while computing yields 0.0.
        Dim Qslab As Double
        Dim I_In_List As New List(Of Integer)
        I_In_List = DS.ListOfWallsAtX(X, MyN)
        Dim I As Integer
        If I_In_List.Count > 0 Then
            I = I_In_List(0)
        End If


        If UseCustomLineMode Then
            Dim tmpB As New MOD_BoringClass.Boring(0, 0)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, tmpB, MySoils, P3)
            ' The generated boring is adjusted for the design section's soil zones at X before
            ' use.
            MOD_SoilZone.SoilZone.AdjustBoringForZones(tmpB, MyN, X, MySoils, DS.SoilZones)

            Try

                ' The 13th argument picks the overload. Passing IncludeFieldSurchargesB calls the
                ' Boolean-flag variant, whose HT comes from Y_SurfaceGeneral. Passing RT_Wal calls
                ' the RT wall variant, which adds the wall section load and no field surcharges.
                ' The RT variant is used only when the wall is an RT wall and the stage's base
                ' wall is active.
                If DS.Staging(I).MyWall.UseRT_Wall = False Then
                    SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(I).S(MyN), tmpB, DS.Staging(I).MyWall, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
                Else
                    If DS.Staging(I).S(MyN).BaseWallIsActive = True Then
                        SVE = SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(I).S(MyN), tmpB, DS.Staging(I).MyWall, AddWaterAboveY, MyU, MySoils, DS, DS.Staging(I).RT_Wal, P3)
                    Else
                        SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(I).S(MyN), tmpB, DS.Staging(I).MyWall, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
                    End If
                End If
            Catch ex As Exception
                SVE = 0.0#
            End Try

        Else
            ' Without soil zones MyB goes straight through. With zones, AdjustBoringForZones is
            ' applied to tmpBDS, filled by MyB.CopyTo, rather than to MyB.
            If DS.SoilZones.Count = 0 Then
                Try
                    If DS.Staging(I).MyWall.UseRT_Wall = False Then
                        SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(I).S(MyN), MyB, DS.Staging(I).MyWall, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
                    Else
                        If DS.Staging(I).S(MyN).BaseWallIsActive = True Then
                            SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(I).S(MyN), MyB, DS.Staging(I).MyWall, AddWaterAboveY, MyU, MySoils, DS, DS.Staging(I).RT_Wal, P3)
                        Else
                            SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(I).S(MyN), MyB, DS.Staging(I).MyWall, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
                        End If
                    End If
                Catch ex As Exception
                    SVE = 0.0#
                End Try
            Else
                Dim tmpBDS As New MOD_BoringClass.Boring(0, 0)
                MyB.CopyTo(tmpBDS, False, False)
                MOD_SoilZone.SoilZone.AdjustBoringForZones(tmpBDS, MyN, X, MySoils, DS.SoilZones)
                Try
                    If DS.Staging(I).MyWall.UseRT_Wall = False Then
                        SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(I).S(MyN), tmpBDS, DS.Staging(I).MyWall, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
                    Else
                        If DS.Staging(I).S(MyN).BaseWallIsActive = True Then

                            SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(I).S(MyN), tmpBDS, DS.Staging(I).MyWall, AddWaterAboveY, MyU, MySoils, DS, DS.Staging(I).RT_Wal, P3)
                        Else

                            SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, DS.Staging(I).S(MyN), tmpBDS, DS.Staging(I).MyWall, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
                        End If
                    End If

                Catch ex As Exception
                    SVE = 0.0#
                End Try
            End If
        End If

        If IncludeSlabsB = True Then
            SVE += Qslab
        End If

    End Function

    ''' <summary>
    ''' Vertical stress with the surface elevation from Y_SurfaceGeneral, which picks the wall
    ''' staging that covers X. The water unit weight comes from DS.Staging(0). Layer handling
    ''' matches the single-stage SVE_BASE.
    ''' </summary>
    Public Function SVE_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                             ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallInstance,
                             ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer,
                             ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef IncludeFieldSurchargesB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        Dim sum_H As Double
        Dim HT As Double
        Dim i, ER, EY, EU, nL, NSR As Integer
        Dim ELR As Double
        Dim Sum_R_Neg As Double

        Dim Sum_geff As Double
        Dim g_eff As Double

        Dim ConvG As Double = 1000.0#

        ConvG = DS.ProjectInfo.ConvG

        nL = MyB.Nlayers
        HT = Y_SurfaceGeneral(MyN, X, DS, P3)

        If (Y >= HT) Then
            sum_H = 0.0#
            ' As in SVE_BASE_BORING, this negative water term and the positive one added later
            ' cancel. A point at or above the surface therefore returns only the field surcharges.
            If (AddWaterAboveY = True) Then
                If (ELW > HT) Then
                    sum_H = -(ELW - HT) * DS.Staging(0).Water.g * ConvG
                End If
            End If
        Else
            If (nL = 1) Then
                sum_H = (HT - Y) * MySoils(MyB.MyLayers(1).LayerIndx).gt * ConvG
                If (ELW < HT And Y < ELW) Then
                    sum_H = sum_H - (HT - ELW) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If

                If (ELW < Y) Then
                    sum_H = sum_H - (HT - Y) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If
                sum_H = sum_H - u

            Else
                ER = 1
                EY = 1
                EU = 1
                For i = 1 To nL
                    ELR = MyB.MyLayers(i).EL
                    If (HT <= ELR) Then ER = i
                    If (Y < ELR) Then EY = i
                    If (ELW < ELR) Then EU = i
                Next

                sum_H = 0.0#
                'Calculate the contribution per unit area of soil layers that are under the excavation level
                If (EY > 1) Then
                    For i = 1 To EY - 1
                        sum_H = sum_H + (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                    Next
                    sum_H = sum_H + (MyB.MyLayers(EY).EL - Y) * MySoils(MyB.MyLayers(EY).LayerIndx).gt
                Else
                    sum_H = sum_H + (MyB.MyLayers(EY).EL - Y) * MySoils(MyB.MyLayers(EY).LayerIndx).gt
                End If

                'Add the contribution of the level from sur von till the top of the soil profile
                If (HT > MyB.MyLayers(1).EL) Then
                    sum_H = sum_H + (HT - MyB.MyLayers(1).EL) * MySoils(MyB.MyLayers(1).LayerIndx).gt
                End If

                'Subtract the part between the natural surface and the excavation level
                Sum_R_Neg = 0.0#
                If (HT < MyB.MyLayers(1).EL) Then
                    If (ER > 1) Then
                        For i = 1 To ER - 1
                            Sum_R_Neg = Sum_R_Neg + (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                        Next
                        Sum_R_Neg = Sum_R_Neg + (MyB.MyLayers(ER).EL - HT) * MySoils(MyB.MyLayers(ER).LayerIndx).gt
                    Else
                        Sum_R_Neg = Sum_R_Neg + (MyB.MyLayers(ER).EL - HT) * MySoils(MyB.MyLayers(ER).LayerIndx).gt
                    End If
                    sum_H = sum_H - Sum_R_Neg
                End If

                Sum_geff = 0.0#
                If (ELW < HT And Y < HT) Then
                    NSR = MyB.Nlayers

                    For i = 1 To EU
                        If (i < NSR) Then
                            g_eff = Math.Min(MyB.MyLayers(i).EL, HT) - Math.Max(Math.Max(ELW, MyB.MyLayers(i + 1).EL), Y)
                        Else
                            g_eff = Math.Min(MyB.MyLayers(i).EL, HT) - Math.Max(ELW, Y)
                        End If
                        g_eff = Math.Max(g_eff, 0.0#)
                        Sum_geff = Sum_geff + g_eff * (MySoils(MyB.MyLayers(i).LayerIndx).gt - MySoils(MyB.MyLayers(i).LayerIndx).gd)
                    Next

                    If (HT > MyB.MyLayers(1).EL) Then
                        Sum_geff = Sum_geff + (HT - MyB.MyLayers(1).EL) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd)
                    End If

                End If

                sum_H = sum_H - Sum_geff
                sum_H = sum_H * ConvG - u

            End If
        End If

        If (AddWaterAboveY = True) Then
            If (ELW > HT) Then
                sum_H = sum_H + (ELW - HT) * DS.Staging(0).Water.g * ConvG
            End If
        End If

        Dim QFieldSuch As Double
        ' Field surcharges at X are added without ConvG scaling, only when the flag is set and
        ' DS.Surcharges has entries.
        If (IncludeFieldSurchargesB = True AndAlso DS.Surcharges.Count <> 0) Then
            QFieldSuch = MOD_DeepCalculator.QfieldSuchargesAtX(MyN, X, DS.Surcharges)
            sum_H = sum_H + QFieldSuch
        End If

        Return sum_H

    End Function

    ''' <summary>
    ''' Routes to the RT wall variant of SVE_BASE with the given stage MyST and wall MyW, choosing
    ''' the boring as in the SVE_RT overload. The boring is generated and zone-adjusted, used as
    ''' given when there are no zones, or a zone-adjusted tmpBDS. No exception handling wraps these
    ''' calls.
    ''' </summary>
    Public Function SVE(ByRef Slabs() As ConcreteSection, ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                        ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallInstance, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer,
                        ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef R As MOD_RT_WALL.RT_Wall, ByRef UseCustomLines As Boolean,
                        ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef p3 As MOD_3D_Project.Project3D_Deep) As Double

        If UseCustomLines Then
            Dim tmpB As New MOD_BoringClass.Boring(0, 0)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, tmpB, MySoils, p3)
            MOD_SoilZone.SoilZone.AdjustBoringForZones(tmpB, MyN, X, MySoils, DS.SoilZones)
            Return MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, tmpB, MyW, AddWaterAboveY, MyU, MySoils, DS, R, p3)
        Else
            If DS.SoilZones.Count = 0 Then
                Return MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, MyB, MyW, AddWaterAboveY, MyU, MySoils, DS, R, p3)
            Else
                Dim tmpBDS As New MOD_BoringClass.Boring(0, 0)
                MyB.CopyTo(tmpBDS, False, False)
                MOD_SoilZone.SoilZone.AdjustBoringForZones(tmpBDS, MyN, X, MySoils, DS.SoilZones)
                Return MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, tmpBDS, MyW, AddWaterAboveY, MyU, MySoils, DS, R, p3)
            End If
        End If

    End Function

    ''' <summary>
    ''' Vertical stress for a stage with an RT wall R. HT comes from the RT-aware Y_Surface, and the
    ''' soil and water terms follow SVE_BASE. When X falls within the wall's x range, the section
    ''' load from RT_Wall_SectionW_NET is added. Field surcharges are not added in this variant.
    ''' </summary>
    Public Function SVE_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                             ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallInstance,
                             ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer,
                             ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef R As MOD_RT_WALL.RT_Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        Dim sum_H As Double
        Dim sum_rg As Double
        Dim sum_R As Double
        Dim HT As Double
        Dim i, ER, EY, EU, nL, NSR As Integer
        Dim Sum_R_Neg As Double

        Dim Sum_geff As Double
        Dim ht_geff As Double
        Dim g_eff As Double
        Dim L As Double
        Dim H As Double
        Dim x_exist As Boolean
        Dim R_area_sum As Double
        Dim La As Double
        Dim Aw As Double

        Dim ConvG As Double = 1000.0#

        ConvG = DS.ProjectInfo.ConvG

        nL = MyB.Nlayers
        HT = Y_Surface(MyN, X, MyST, MyW, R, P3)

        ' Unlike the other variants, no negative water term is set here. A point above the surface
        ' therefore still receives the full water column added below when ELW > HT.
        If (Y >= HT) Then
            sum_H = 0.0#
        Else
            If (nL = 1) Then
                sum_H = (HT - Y) * MySoils(MyB.MyLayers(1).LayerIndx).gt * ConvG
                If (ELW < HT And Y < ELW) Then
                    sum_H = sum_H - (HT - ELW) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If

                If (ELW < Y) Then
                    sum_H = sum_H - (HT - Y) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd) * ConvG
                End If
                sum_H = sum_H - u

            Else
                ER = 1
                EY = 1
                EU = 1
                For i = 1 To nL
                    If (HT <= MyB.MyLayers(i).EL) Then ER = i
                    If (Y < MyB.MyLayers(i).EL) Then EY = i
                    If (ELW < MyB.MyLayers(i).EL) Then EU = i
                Next

                sum_H = 0.0#
                'Calculate the contribution per unit area of soil layers that are under the excavation level
                If (EY > 1) Then
                    For i = 1 To EY - 1
                        sum_H = sum_H + (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                    Next
                    sum_H = sum_H + (MyB.MyLayers(EY).EL - Y) * MySoils(MyB.MyLayers(EY).LayerIndx).gt
                Else
                    sum_H = sum_H + (MyB.MyLayers(EY).EL - Y) * MySoils(MyB.MyLayers(EY).LayerIndx).gt
                End If

                'Add the contribution of the level from sur von till the top of the soil profile
                If (HT > MyB.MyLayers(1).EL) Then
                    sum_H = sum_H + (HT - MyB.MyLayers(1).EL) * MySoils(MyB.MyLayers(1).LayerIndx).gt
                End If

                'Subtract the part between the natural surface and the excavation level
                Sum_R_Neg = 0.0#
                If (HT < MyB.MyLayers(1).EL) Then
                    If (ER > 1) Then
                        For i = 1 To ER - 1
                            Sum_R_Neg = Sum_R_Neg + (MyB.MyLayers(i).EL - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                        Next
                        Sum_R_Neg = Sum_R_Neg + (MyB.MyLayers(ER).EL - HT) * MySoils(MyB.MyLayers(ER).LayerIndx).gt
                    Else
                        Sum_R_Neg = Sum_R_Neg + (MyB.MyLayers(ER).EL - HT) * MySoils(MyB.MyLayers(ER).LayerIndx).gt
                    End If
                    sum_H = sum_H - Sum_R_Neg
                End If

                Sum_geff = 0.0#
                If (ELW < HT And Y < HT) Then
                    NSR = MyB.Nlayers

                    For i = 1 To EU
                        If (i < NSR) Then
                            g_eff = Math.Min(MyB.MyLayers(i).EL, HT) - Math.Max(Math.Max(ELW, MyB.MyLayers(i + 1).EL), Y)
                        Else
                            g_eff = Math.Min(MyB.MyLayers(i).EL, HT) - Math.Max(ELW, Y)
                        End If
                        g_eff = Math.Max(g_eff, 0.0#)
                        Sum_geff = Sum_geff + g_eff * (MySoils(MyB.MyLayers(i).LayerIndx).gt - MySoils(MyB.MyLayers(i).LayerIndx).gd)
                    Next

                    If (HT > MyB.MyLayers(1).EL) Then
                        Sum_geff = Sum_geff + (HT - MyB.MyLayers(1).EL) * (MySoils(MyB.MyLayers(1).LayerIndx).gt - MySoils(MyB.MyLayers(1).LayerIndx).gd)
                    End If

                End If

                sum_H = sum_H - Sum_geff
                sum_H = sum_H * ConvG - u

            End If
        End If


        If (AddWaterAboveY = True) Then
            If (ELW > HT) Then
                sum_H = sum_H + (ELW - HT) * DS.Staging(0).Water.g * ConvG
            End If
        End If

        Dim Qslab As Double
        Dim minX As Double
        Dim maxX As Double
        Qslab = 0.0#
        ' minX and maxX span every x coordinate of the RT wall outline, so the section load
        ' applies only for X inside that span, ends included.
        minX = R.x(0)
        maxX = R.x(0)
        For i = 0 To R.x.GetUpperBound(0)
            maxX = Math.Max(maxX, R.x(i))
            minX = Math.Min(minX, R.x(i))
        Next

        If X >= minX And X <= maxX Then
            ' The concrete unit weight is looked up by R.ConcMatIndex in the Project3D value in
            ' scope, not in P3. The result is added to sum_H without ConvG scaling.
            Qslab = MOD_RT_WALL.RT_Wall_SectionW_NET(R, Project3D.Concrete(R.ConcMatIndex).g, X, True, MyN, Y, ELW, 0.0#, MyST, MyB, MyW, True, MyU, MySoils, DS, P3)
            sum_H += Qslab
        End If

        Return sum_H

    End Function

    ''' <summary>
    ''' Routes to the Boolean-flag SVE_BASE variant with the given stage and wall, choosing the
    ''' boring as the other overloads do: generated and zone-adjusted, given as is without zones, or
    ''' a zone-adjusted copy.
    ''' </summary>
    Public Function SVE(ByRef Slabs() As ConcreteSection, ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double,
                        ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallInstance, ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer,
                        ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef IncludeFieldSurchargesB As Boolean, ByRef UseCustomLines As Boolean,
                        ByRef tempUserCode As General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        Dim Qslab As Double

        If UseCustomLines Then
            Dim tmpBDS As New MOD_BoringClass.Boring(0, 0)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, tmpBDS, MySoils, P3)
            MOD_SoilZone.SoilZone.AdjustBoringForZones(tmpBDS, MyN, X, MySoils, DS.SoilZones)
            SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, tmpBDS, MyW, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
        Else
            If DS.SoilZones.Count = 0 Then
                SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, MyB, MyW, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
            Else
                Dim tmpBDS As New MOD_BoringClass.Boring(0, 0)
                MyB.CopyTo(tmpBDS, False, False)
                MOD_SoilZone.SoilZone.AdjustBoringForZones(tmpBDS, MyN, X, MySoils, DS.SoilZones)
                SVE = MOD_SVE.SVE_BASE(MyN, X, Y, ELW, u, MyST, tmpBDS, MyW, AddWaterAboveY, MyU, MySoils, DS, IncludeFieldSurchargesB, P3)
            End If
        End If

        If IncludeSlabsB = True Then
            SVE += Qslab
        End If

    End Function

    ''' <summary>
    ''' Derives pore pressure and water elevation for stage MyN at (X, Y), then calls the SVE_RT
    ''' overload with the design section's custom-line mode and slabs included.
    ''' </summary>
    Public Function SVE_QUICK(MyN As Integer, X As Double, Y As Double, ByRef MyB As MOD_BoringClass.Boring,
                                ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection,
                            ByRef IncludeFieldSurchargesB As Boolean, ByRef tempUserCode As General_SoilCode, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        Dim Stagen As Integer = -1

        Dim z_water As Double
        Dim U As Double
        Dim NTV_Svehatstage As Integer
        NTV_Svehatstage = -1
        ' Pore pressure at the point comes from Water_UatXYZ, which also takes the first wall's Y.
        z_water = Water_UatXYZ(MyN, DS, X, Y, DS.MyWall(0).Y, DS.ProjectInfo)
        ' Water elevation for stage MyN is read against the first staging entry's stage, with
        ' NTV_Svehatstage passed as -1.
        Dim Z_Water_StageN# = Water_EL(MyN, X, DS, NTV_Svehatstage, DS.Staging(0).S(MyN))
        Dim Igore_RT_Wall As Boolean = True

        ' Igore_RT_Wall, set to True, goes in the AddWaterAboveY position, so water above the
        ' surface is included. The project's unit system goes in as MyU.
        SVE_QUICK = SVE(P3.Slabs, MyN, X, Y, Z_Water_StageN, z_water, MyB, Igore_RT_Wall, DS.ProjectInfo.UnitSystem,
                     MySoils, DS, IncludeFieldSurchargesB, DS.UseCustomLineMode, tempUserCode, True, P3)

    End Function

    ''' <summary>
    ''' With equal X, returns the angle at X1 looking left. Otherwise it averages, through
    ''' List_FindAverage, the secant angles from (X1, Y1) to nn evenly spaced points ending at X2.
    ''' The return type is not declared, so the result is an Object.
    ''' </summary>
    Public Function AverageSurfaceAngle_X1X2(ByRef MyN As Integer, ByRef X1 As Double, ByRef X2 As Double, ByRef ST As MOD_StageClass.Stage,
                                             ByRef MyW As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal DX As Double)
        Dim Y1 As Double
        Dim Y2 As Double
        If X1 = X2 Then
            Return SurfaceAngle_AtX(MyN, MyW, ST, True, X1, P3)
        Else
            Y1 = Y_Surface(MyN, X1, ST, MyW, P3)
            Dim nn%
            ' nn is |X2 - X1| / |DX| rounded by CInt, and at least 1. A DX of zero leaves nn at 0
            ' before the Max, giving a single sample at X2.
            If DX <> 0.0# Then nn = CInt(Math.Abs(X2 - X1) / Math.Abs(DX))
            nn = Math.Max(nn, 1)

            Dim s As New List(Of Double)
            Dim xx As Double
            For i = 1 To nn
                ' Example: X1 = 0, X2 = 2 and DX = 0.5 give nn = 4 and samples at 0.5, 1, 1.5 and
                ' 2. Each angle is Atan of the rise from Y1 over the distance from X1.
                xx = X1 + (X2 - X1) * i / nn
                Y2 = Y_Surface(MyN, xx, ST, MyW, P3)
                s.Add(Math.Atan((Y2 - Y1) / (xx - X1)))
            Next

            Return Mod_Math.List_FindAverage(s)
        End If
    End Function

    ''' <summary>
    ''' Shortcut to Y_SurfaceGeneral, which chooses the wall staging covering X.
    ''' </summary>
    Public Function Y_Surface(ByRef MyN As Integer, ByRef X As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        Return Y_SurfaceGeneral(MyN, X, DS, P3)

    End Function

    ''' <summary>
    ''' Surface elevation at X for one stage and wall. For a vertical wall, the left polyline serves
    ''' X up to the wall face, the wall top covers X inside its width, and the right polyline serves
    ''' X past it. For an inclined wall the gap is bridged along BetaWall. For an RT wall both
    ''' polylines are joined and the highest hit is returned.
    ''' </summary>
    Public Function Y_Surface(ByVal MyN As Integer, ByVal X As Double,
                          ByRef MyST As MOD_StageClass.Stage, ByRef MyW As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep,
                              Optional ByVal IncludeSurfaceAboveTopOfWall As Boolean = False) As Double
        Dim L, H, Y, b, slope As Double
        Dim i, Ns, ER, NVX As Integer
        If MyW.UseRT_Wall = False Then
            ' With no right polyline no wall divides the surface, so only the left polyline is
            ' interpolated.
            If MyST.SurfaceR Is Nothing Then
                Return MOD_SVE.Y_SurfaceNoWalls(MyN, X, MyST)
            End If

            If MyW.WallIsInclined = False Then
                ' Left of the wall face, the left segment with x_i < X <= x_(i+1) is interpolated.
                ' If none matches, Y keeps the first left point's elevation unless a later test
                ' replaces it.
                If (X <= MyW.X) Then
                    ER = MyST.SurfaceL.GetUpperBound(0)
                    Y = MyST.SurfaceL(0).Y
                    For i = 0 To ER - 1
                        If (X > MyST.SurfaceL(i).X And X <= MyST.SurfaceL(i + 1).X) Then
                            slope = (MyST.SurfaceL(i + 1).Y - MyST.SurfaceL(i).Y) / (MyST.SurfaceL(i + 1).X - MyST.SurfaceL(i).X)
                            Y = MyST.SurfaceL(i).Y + slope * (X - MyST.SurfaceL(i).X)
                            Return Y
                        ElseIf (MyST.SurfaceL(i).X = MyST.SurfaceL(i + 1).X And MyST.SurfaceL(i).X = X) Then
                            ' A vertical step exactly at X returns the higher of its two points; a
                            ' repeated point with equal Y is passed over.
                            If (MyST.SurfaceL(i).Y <> MyST.SurfaceL(i + 1).Y) Then
                                Y = Math.Max(MyST.SurfaceL(i).Y, MyST.SurfaceL(i + 1).Y)
                                Return Y
                            End If
                        End If
                    Next
                End If

                ' The far face is the wall X plus the section width W taken from the Project3D
                ' value in scope. Both sides are rounded to three decimals first, so X = 5.0004
                ' counts as reaching a face at 5.0.
                If (Math.Round(X, 3) >= Math.Round((MyW.X + Project3D.WallSections(MyW.MyWallIndex).W), 3)) Then
                    ER = MyST.SurfaceR.GetUpperBound(0)
                    For i = 0 To ER - 1
                        If (X >= MyST.SurfaceR(i).X And X <= MyST.SurfaceR(i + 1).X) Then
                            slope = (MyST.SurfaceR(i + 1).Y - MyST.SurfaceR(i).Y) / (MyST.SurfaceR(i + 1).X - MyST.SurfaceR(i).X)
                            Y = MyST.SurfaceR(i).Y + slope * (X - MyST.SurfaceR(i).X)
                            Return Y
                        ElseIf (MyST.SurfaceR(i).X = MyST.SurfaceR(i + 1).X And MyST.SurfaceR(i).X = X) Then
                            If (MyST.SurfaceR(i).Y <> MyST.SurfaceR(i + 1).Y) Then
                                Y = Math.Max(MyST.SurfaceR(i).Y, MyST.SurfaceR(i + 1).Y)
                                Return Y
                            End If
                        End If
                    Next
                    ' When no right segment contains X, the last right point's elevation is used.
                    ' The exception is X equal to the first right point's X to three decimals,
                    ' which takes that point's elevation.
                    Y = MyST.SurfaceR(ER).Y
                    If (Math.Round(X, 3) = Math.Round((MyST.SurfaceR(0).X), 3)) Then
                        Y = MyST.SurfaceR(0).Y
                    End If
                ElseIf (X > MyW.X And X < (MyW.X + Project3D.WallSections(MyW.MyWallIndex).W)) Then
                    'If the surface is defined and it is above the top of the wall take the surface elevation 
                    If IncludeSurfaceAboveTopOfWall = True Then
                        ' Inside the wall width the result is the wall top. With
                        ' IncludeSurfaceAboveTopOfWall set, it is raised to the right surface's
                        ' first elevation when the left polyline's last point and the right
                        ' polyline's first point share that elevation to three decimals.
                        Y = MyW.Top
                        ER = MyST.SurfaceL.GetUpperBound(0)
                        If (Math.Round(MyST.SurfaceL(ER).Y, 3) = Math.Round(MyST.SurfaceR(0).Y, 3)) Then
                            Y = Math.Max(Y, MyST.SurfaceR(0).Y)
                        End If
                    Else
                        Return MyW.Top
                    End If
                End If

            Else

                ' Inclined wall: the left polyline covers X up to its last point, and X at or left
                ' of its start clamps to the first point's elevation.
                If (MyST.SurfaceL Is Nothing = False) Then
                    NVX = MyST.SurfaceL.GetUpperBound(0)
                    If (X <= MyST.SurfaceL(NVX).X) Then
                        'Inserita nel caso che il muro sia inclinato e che X sia esterna rispetto alla polilinea sinistra
                        ER = MyST.SurfaceL.GetUpperBound(0)
                        Y = MyST.SurfaceL(0).Y
                        If (X <= MyST.SurfaceL(0).X) Then
                            Return Y
                        End If
                        'End of insertion
                        For i = 0 To ER - 1
                            If (X > MyST.SurfaceL(i).X And X <= MyST.SurfaceL(i + 1).X) Then
                                slope = (MyST.SurfaceL(i + 1).Y - MyST.SurfaceL(i).Y) / (MyST.SurfaceL(i + 1).X - MyST.SurfaceL(i).X)
                                Y = MyST.SurfaceL(i).Y + slope * (X - MyST.SurfaceL(i).X)
                                Return Y
                            ElseIf (MyST.SurfaceL(i).X = MyST.SurfaceL(i + 1).X And MyST.SurfaceL(i).X = X) Then
                                If (MyST.SurfaceL(i).Y <> MyST.SurfaceL(i + 1).Y) Then
                                    Y = Math.Max(MyST.SurfaceL(i).Y, MyST.SurfaceL(i + 1).Y)
                                    Return Y
                                End If
                            End If
                        Next
                    End If
                End If

                ' The right polyline covers X from its first point on, and X at or beyond its end
                ' clamps to the last point's elevation.
                If (MyST.SurfaceR Is Nothing = False) Then
                    If (X >= MyST.SurfaceR(0).X) Then
                        ER = MyST.SurfaceR.GetUpperBound(0)
                        If (X >= MyST.SurfaceR(ER).X) Then
                            Y = MyST.SurfaceR(ER).Y
                            Return Y
                        End If
                        For i = 0 To ER - 1
                            If (X >= MyST.SurfaceR(i).X And X <= MyST.SurfaceR(i + 1).X) Then
                                slope = (MyST.SurfaceR(i + 1).Y - MyST.SurfaceR(i).Y) / (MyST.SurfaceR(i + 1).X - MyST.SurfaceR(i).X)
                                Y = MyST.SurfaceR(i).Y + slope * (X - MyST.SurfaceR(i).X)
                                Return Y
                            ElseIf (MyST.SurfaceR(i).X = MyST.SurfaceR(i + 1).X And MyST.SurfaceR(i).X = X) Then
                                If (MyST.SurfaceR(i).Y <> MyST.SurfaceR(i + 1).Y) Then
                                    Y = Math.Max(MyST.SurfaceR(i).Y, MyST.SurfaceR(i + 1).Y)
                                    Return Y
                                End If
                            End If
                        Next
                    End If
                End If

                ' X lies in the gap between the polylines. If their facing ends share an
                ' elevation, that elevation is the result.
                If (MyST.SurfaceL Is Nothing = False And MyST.SurfaceR Is Nothing = False) Then
                    If MyST.SurfaceL(NVX).Y = MyST.SurfaceR(0).Y Then
                        Y = MyST.SurfaceR(0).Y
                        Return Y
                    End If
                    ' Xp is where a line leaving the left end, moving tan(RAD(BetaWall)) sideways
                    ' per unit of drop, reaches the right elevation. Example: left end (5, 10),
                    ' right start at Y = 4 and tan(RAD(BetaWall)) = 0.5 give Xp = 8. X >= 8
                    ' returns 4, and a smaller X goes to Find_VALinBetweenX with (5, 10) and (8,
                    ' 4).
                    Dim Xp As Double = MyST.SurfaceL(NVX).X + Math.Tan(RAD(MyW.BetaWall)) * (MyST.SurfaceL(NVX).Y - MyST.SurfaceR(0).Y)
                    If X >= Xp Then
                        Y = MyST.SurfaceR(0).Y
                    Else
                        Y = Find_VALinBetweenX(X, MyST.SurfaceL(NVX).X, MyST.SurfaceL(NVX).Y, Xp, MyST.SurfaceR(0).Y)
                    End If
                ElseIf (MyST.SurfaceL Is Nothing = True And MyST.SurfaceR Is Nothing = False) Then
                    ' With only a right polyline, X at or left of its start takes its first
                    ' elevation.
                    If X <= MyST.SurfaceR(0).X Then
                        Y = MyST.SurfaceR(0).Y
                    End If
                End If

            End If

        Else

            ' RT wall: the left and right polylines are joined into one point list p, left points
            ' first.
            If (MyW.UseRT_Wall = True) Then
                Try
                    Dim YY() As Double
                    Dim p() As MODgraphs.Dpoint
                    Dim M1 As Integer
                    M1 = -1
                    If Not MyST.SurfaceL Is Nothing Then
                        NVX = MyST.SurfaceL.GetUpperBound(0)
                        ReDim p(NVX)
                        For i = 0 To NVX
                            p(i) = MyST.SurfaceL(i)
                        Next
                        M1 = p.GetUpperBound(0)
                    End If
                    If Not MyST.SurfaceR Is Nothing Then
                        NVX = M1 + 1 + MyST.SurfaceR.GetUpperBound(0)

                        ReDim Preserve p(NVX)
                        For i = M1 + 1 To NVX
                            p(i) = MyST.SurfaceR(i - 1 - M1)
                        Next

                    End If
                    NVX = p.GetUpperBound(0)
                    Dim w As Boolean = False
                    Dim pp As Integer = -1
                    Y = p(0).Y
                    ' Every segment with x_i < X <= x_(i+1) yields an elevation and the highest is
                    ' kept, so where the joined outline folds back over X the upper surface wins.
                    ' With no match Y stays at p(0).Y.
                    For i = 0 To NVX - 1
                        If (X > p(i).X And X <= p(i + 1).X) Then
                            If (p(i + 1).X = p(i).X) Then
                                Y = Math.Max(p(i).Y, p(i + 1).Y)
                                w = True
                            Else
                                slope = (p(i + 1).Y - p(i).Y) / (p(i + 1).X - p(i).X)
                                Y = p(i).Y + slope * (X - p(i).X)
                                w = True
                            End If
                            pp += 1
                            ReDim Preserve YY(pp)
                            YY(pp) = Y
                        End If
                    Next
                    If (w = True) Then
                        Y = YY(0)
                        For i = 0 To YY.GetUpperBound(0)
                            Y = Math.Max(Y, YY(i))
                        Next
                    End If
                Catch ex As Exception
                    ' An exception is shown in a message box titled with lstr(5275), and Y is
                    ' returned as it stood.
                    Dim stmp As String = ex.ToString
                    MsgBox(stmp, 0, lstr(5275))
                End Try
            End If
        End If

        Return Y

    End Function

    ''' <summary>
    ''' Surface elevation at X from the stage's polylines alone, with no wall. The left polyline
    ''' serves X up to its last point and the right polyline from its first point.
    ''' Find_VALinBetweenX over the last left and first right points covers the gap.
    ''' </summary>
    Public Function Y_Surface(ByRef X As Double, ByRef MyST As MOD_StageClass.Stage) As Double

        If MyST.SurfaceR Is Nothing Then
            Return MOD_SVE.Y_SurfaceNoWalls(X, MyST)
        End If

        Dim Xr As Double
        Dim XL As Double
        Dim ER As Integer
        Dim slope As Double
        Dim YY As Double

        XL = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
        ' The left side goes through Y_SurfaceNoWalls, so X left of the left polyline's start gets
        ' its first elevation.
        If (X <= XL) Then
            Return MOD_SVE.Y_SurfaceNoWalls(X, MyST)
        ElseIf (Math.Round(X, 3) >= Math.Round(MyST.SurfaceR(0).X, 3)) Then

            ER = MyST.SurfaceR.GetUpperBound(0)
            For i = 0 To ER - 1
                If (X >= MyST.SurfaceR(i).X And X <= MyST.SurfaceR(i + 1).X) Then
                    slope = (MyST.SurfaceR(i + 1).Y - MyST.SurfaceR(i).Y) / (MyST.SurfaceR(i + 1).X - MyST.SurfaceR(i).X)
                    YY = MyST.SurfaceR(i).Y + slope * (X - MyST.SurfaceR(i).X)
                    Return YY
                ElseIf (MyST.SurfaceR(i).X = MyST.SurfaceR(i + 1).X And MyST.SurfaceR(i).X = X) Then
                    If (MyST.SurfaceR(i).Y <> MyST.SurfaceR(i + 1).Y) Then
                        YY = Math.Max(MyST.SurfaceR(i).Y, MyST.SurfaceR(i + 1).Y)
                        Return YY
                    End If
                End If
            Next
            YY = MyST.SurfaceR(ER).Y
            If (Math.Round(X, 3) = Math.Round((MyST.SurfaceR(0).X), 3)) Then
                YY = MyST.SurfaceR(0).Y
            End If

            Return YY

        Else
            Return Find_VALinBetweenX(X, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)), MyST.SurfaceR(0))
        End If

    End Function

    ''' <summary>
    ''' Interpolates the left polyline only. Y starts at the first point's elevation and keeps it
    ''' when X falls outside every segment, on either side. Example: points (0, 10) and (10, 5) give
    ''' 7.5 at X = 5 and 10 at X = 12.
    ''' </summary>
    Public Function Y_SurfaceNoWalls(ByVal MyN As Integer, ByVal X As Double, ByRef MyST As MOD_StageClass.Stage) As Double
        Dim slope As Double
        Dim ER As Integer
        Y_SurfaceNoWalls = MyST.SurfaceL(0).Y
        ER = MyST.SurfaceL.GetUpperBound(0)

        For i = 0 To ER - 1
            If (X > MyST.SurfaceL(i).X And X <= MyST.SurfaceL(i + 1).X) Then
                slope = (MyST.SurfaceL(i + 1).Y - MyST.SurfaceL(i).Y) / (MyST.SurfaceL(i + 1).X - MyST.SurfaceL(i).X)
                Y_SurfaceNoWalls = MyST.SurfaceL(i).Y + slope * (X - MyST.SurfaceL(i).X)
                Exit For

            ElseIf (MyST.SurfaceL(i).X = MyST.SurfaceL(i + 1).X And MyST.SurfaceL(i).X = X) Then
                If (MyST.SurfaceL(i).Y <> MyST.SurfaceL(i + 1).Y) Then
                    Y_SurfaceNoWalls = Math.Max(MyST.SurfaceL(i).Y, MyST.SurfaceL(i + 1).Y)
                    Exit For
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Same interpolation as the overload above, for callers without a stage number.
    ''' </summary>
    Public Function Y_SurfaceNoWalls(ByVal X As Double, ByRef MyST As MOD_StageClass.Stage) As Double
        Dim slope As Double
        Dim ER As Integer
        Y_SurfaceNoWalls = MyST.SurfaceL(0).Y
        ER = MyST.SurfaceL.GetUpperBound(0)

        For i = 0 To ER - 1
            If (X > MyST.SurfaceL(i).X And X <= MyST.SurfaceL(i + 1).X) Then
                slope = (MyST.SurfaceL(i + 1).Y - MyST.SurfaceL(i).Y) / (MyST.SurfaceL(i + 1).X - MyST.SurfaceL(i).X)
                Y_SurfaceNoWalls = MyST.SurfaceL(i).Y + slope * (X - MyST.SurfaceL(i).X)
                Exit For

            ElseIf (MyST.SurfaceL(i).X = MyST.SurfaceL(i + 1).X And MyST.SurfaceL(i).X = X) Then
                If (MyST.SurfaceL(i).Y <> MyST.SurfaceL(i + 1).Y) Then
                    Y_SurfaceNoWalls = Math.Max(MyST.SurfaceL(i).Y, MyST.SurfaceL(i + 1).Y)
                    Exit For
                End If
            End If
        Next
    End Function

    'SVE_RT
    Public Function Y_Surface(ByVal MyN As Integer, ByVal X As Double,
                          ByVal MyST As MOD_StageClass.Stage, ByRef MyW As MOD_WallResults.WallInstance, ByRef R As MOD_RT_WALL.RT_Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        ' RT-aware surface elevation; without a right polyline only the left one is read. For a
        ' non-RT wall the wall width comes from P3's section, and vertical steps get no special
        ' handling. For an RT wall, the left polyline, selected RT wall vertices and the right
        ' polyline form one outline, and the highest elevation found at X is returned.
        Dim L, H, Y, b, slope As Double
        Dim i, Ns, ER, NVX As Integer
        Dim YY() As Double

        If MyST.SurfaceR Is Nothing Then
            Return Y_SurfaceNoWalls(MyN, X, MyST)
        End If

        If MyW.UseRT_Wall = False Then
            ' L is the wall section width from P3; X strictly inside (MyW.X, MyW.X + L) gets the
            ' wall top.
            L = P3.WallSections(MyW.MyWallIndex).GetSectionWidth
            If (X <= MyW.X) Then
                ER = MyST.SurfaceL.GetUpperBound(0)
                ' Left of the wall face with no matching segment, Y keeps the first left point's
                ' elevation.
                Y = MyST.SurfaceL(0).Y
                For i = 0 To ER - 1
                    If (X > MyST.SurfaceL(i).X And X <= MyST.SurfaceL(i + 1).X) Then
                        slope = (MyST.SurfaceL(i + 1).Y - MyST.SurfaceL(i).Y) / (MyST.SurfaceL(i + 1).X - MyST.SurfaceL(i).X)
                        Y = MyST.SurfaceL(i).Y + slope * (X - MyST.SurfaceL(i).X)
                        Return Y
                    End If
                Next
            End If
            If (X > MyW.X And X < (MyW.X + L)) Then
                Y = MyW.Top
            ElseIf (X >= (MyW.X + L)) Then
                ER = MyST.SurfaceR.GetUpperBound(0)
                For i = 0 To ER - 1
                    If (X >= MyST.SurfaceR(i).X And X <= MyST.SurfaceR(i + 1).X) Then
                        slope = (MyST.SurfaceR(i + 1).Y - MyST.SurfaceR(i).Y) / (MyST.SurfaceR(i + 1).X - MyST.SurfaceR(i).X)
                        Y = MyST.SurfaceR(i).Y + slope * (X - MyST.SurfaceR(i).X)
                        Return Y
                    End If
                Next
                ' When no right segment contains X, the last right point's elevation is used.
                Y = MyST.SurfaceR(ER).Y
            End If

        Else


            Try
                NVX = MyST.SurfaceL.GetUpperBound(0)
                ER = MyST.SurfaceR.GetUpperBound(0)

                ' X at or beyond either outer end returns that end's elevation directly.
                If (X >= MyST.SurfaceR(ER).X) Then
                    Y = MyST.SurfaceR(ER).Y
                    Return Y
                End If

                If (X <= MyST.SurfaceL(0).X) Then
                    Y = MyST.SurfaceL(0).Y
                    Return Y
                End If

                Dim p(NVX) As Dpoint
                For i = 0 To NVX
                    p(i) = MyST.SurfaceL(i)
                Next

                ' One or two RT wall points are appended after the left polyline. For types other
                ' than 14, this happens when R.y(1) equals R.y(2) and R.x(2) lies right of the
                ' wall X. Point 3 is appended first if it is not above the left polyline's last
                ' point, then point 2.
                If R.Type <> 14 Then
                    If R.y(1) = R.y(2) And R.x(2) > MyW.X Then
                        If R.y(3) <= p(NVX).Y Then
                            NVX += 1
                            ReDim Preserve p(NVX)
                            p(NVX).X = R.x(3)
                            p(NVX).Y = R.y(3)
                        End If
                        NVX += 1
                        ReDim Preserve p(NVX)
                        p(NVX).X = R.x(2)
                        p(NVX).Y = R.y(2)
                    End If
                Else
                    ' For type 14, a single point is appended at R.Return_RightSideXminBlocks,
                    ' with the elevation of the second-to-last R.y.
                    Dim XN As Double
                    XN = R.Return_RightSideXminBlocks
                    NVX += 1
                    ReDim Preserve p(NVX)
                    p(NVX).X = XN
                    p(NVX).Y = R.y(R.y.GetUpperBound(0) - 1)
                End If

                Dim XL As Double = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
                Dim XR As Double = MyST.SurfaceR(0).X

                NVX = p.GetUpperBound(0)
                ' Each RT wall vertex strictly between XL and XR, compared at three decimals, is
                ' appended 0.01 lower. It is also moved 0.001 left when it stays right of XL.
                ' Example: XL = 5 and vertex (6.5, 3.2) give (6.499, 3.19).
                For i = 0 To R.x.GetUpperBound(0)
                    If Math.Round(R.x(i), 3) > Math.Round(XL, 3) And Math.Round(R.x(i), 3) < Math.Round(XR, 3) Then
                        NVX += 1
                        ReDim Preserve p(NVX)
                        p(NVX).X = R.x(i)
                        If R.x(i) - 0.001 > XL Then p(NVX).X += -0.001
                        p(NVX).Y = R.y(i) - 0.01
                    End If
                Next

                ER = p.GetUpperBound(0)

                ' The right polyline is appended last. The scan joins neighbours in the order they
                ' were appended, not sorted by X.
                NVX = ER + 1 + MyST.SurfaceR.GetUpperBound(0)
                ReDim Preserve p(NVX)
                For i = ER + 1 To NVX
                    p(i) = MyST.SurfaceR(i - 1 - ER)
                Next

                Dim w As Boolean = False
                Dim pp As Integer = -1
                Y = p(0).Y
                ' Every segment with x_i < X <= x_(i+1) yields an elevation and the highest is
                ' returned; with no match Y is p(0).Y.
                For i = 0 To NVX - 1
                    If (X > p(i).X And X <= p(i + 1).X) Then
                        If (p(i + 1).X = p(i).X) Then
                            Y = Math.Max(p(i).Y, p(i + 1).Y)
                            w = True
                        Else
                            slope = (p(i + 1).Y - p(i).Y) / (p(i + 1).X - p(i).X)
                            Y = p(i).Y + slope * (X - p(i).X)
                            w = True
                        End If
                        pp += 1
                        ReDim Preserve YY(pp)
                        YY(pp) = Y
                    End If
                Next

                If (w = True) Then
                    Y = YY(0)
                    For i = 0 To YY.GetUpperBound(0)
                        Y = Math.Max(Y, YY(i))
                    Next
                End If
            Catch ex As Exception
                Dim stmp As String = ex.ToString
                MsgBox(stmp, 0, lstr(5275))

            End Try

        End If

        Return Y

    End Function

    ''' <summary>
    ''' Uses the Project3D value in scope as the project.
    ''' </summary>
    Public Function Y_SurfaceGeneral(ByRef MyN As Integer, ByRef X As Double, ByRef DS As MOD_DesignSection.DesignSection) As Double
        Return Y_SurfaceGeneral(MyN, X, DS, Project3D)
    End Function

    ''' <summary>
    ''' Finds which wall's staging owns X and returns that staging's stage-MyN surface through the
    ''' plain or the RT-aware Y_Surface.
    ''' </summary>
    Public Function Y_SurfaceGeneral(ByRef MyN As Integer, ByRef X As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        Dim Ns As Integer = DS.GetNumberOfWalls
        Dim SI As Integer
        ' SI is the first wall i from 0 to Ns whose stage right X limit is at or beyond X, or Ns
        ' when X is past the last limit; with no walls it stays 0. Example: limits 10, 20 and 30
        ' with Ns = 2 give SI = 1 for X = 15 and SI = 2 for X = 35.
        If Ns > 0 Then
            For i = 0 To Ns
                If X <= DS.Staging(i).S(MyN).GetRightXLimit Then
                    SI = i
                    Exit For
                End If
            Next
            If X > DS.Staging(Ns).S(MyN).GetRightXLimit Then
                SI = Ns
            End If
        End If


        If (DS.Staging(SI).MyWall.UseRT_Wall = False) Then
            Return Y_Surface(MyN, X, DS.Staging(SI).S(MyN), DS.Staging(SI).MyWall, P3)
        Else
            Return Y_Surface(MyN, X, DS.Staging(SI).S(MyN), DS.Staging(SI).MyWall, DS.Staging(SI).RT_Wal, P3)
        End If

    End Function

    ''' <summary>
    ''' Left polyline only, for stage MyN taken from DS.Stages.
    ''' </summary>
    Public Function Y_Surface(ByRef MyN As Integer, ByRef X As Double, ByRef DS As MOD_DesignSection.DesignSection) As Double

        Return Y_SurfaceNoWalls(MyN, X, DS.Stages(MyN))

    End Function

    ''' <summary>
    ''' Angle at X toward the start of the left segment containing X: Atan of that point's height
    ''' above the surface at X over their horizontal distance, positive when the ground rises to the
    ''' left. Example: segment (0, 10) to (10, 5) with X = 4 gives VY = 8 and Atan(2 / 4). Returns 0
    ''' when no segment contains X or anything throws.
    ''' </summary>
    Public Function SurfaceAngle_AtX_NoWalls(ByRef MyN As Integer, ByRef ST As MOD_StageClass.Stage, ByRef LookLeft As Boolean, ByRef X As Double) As Double
        Dim XR As Double = 0.0#
        Dim VRX As Double
        Dim VRY As Double
        Dim VY As Double
        Try
            VY = Y_SurfaceNoWalls(MyN, X, ST)

            For i = 0 To ST.SurfaceL.GetUpperBound(0) - 1
                If ST.SurfaceL(i).X < X And ST.SurfaceL(i + 1).X >= X Then
                    VRX = ST.SurfaceL(i).X
                    VRY = ST.SurfaceL(i).Y
                    XR = Math.Atan((VRY - VY) / Math.Abs(VRX - X))
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try

        Return XR

    End Function

    ''' <summary>
    ''' With LookLeft it measures toward the start of the segment containing X, searching the left
    ''' polyline and then the right. Otherwise it measures toward the segment's end, searching the
    ''' right polyline and then the left. The first match leaves through Exit Try. It returns 0 when
    ''' nothing matches or on exceptions, and uses the no-walls version when there is no right
    ''' polyline.
    ''' </summary>
    Public Function SurfaceAngle_AtX(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallInstance,
                                     ByRef ST As MOD_StageClass.Stage, ByRef LookLeft As Boolean, ByRef X As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        Dim XR As Double = 0.0#
        Dim VRX As Double
        Dim VRY As Double
        Dim VY As Double
        Dim i As Integer

        If ST.SurfaceR Is Nothing Then
            Return SurfaceAngle_AtX_NoWalls(MyN, ST, True, X)
        End If

        Try
            ' VY comes from the wall-aware Y_Surface for this stage and wall.
            VY = Y_Surface(MyN, X, ST, MyW, P3)
            If LookLeft = True Then
                For i = 0 To ST.SurfaceL.GetUpperBound(0) - 1
                    If ST.SurfaceL(i).X < X And ST.SurfaceL(i + 1).X >= X Then
                        VRX = ST.SurfaceL(i).X
                        VRY = ST.SurfaceL(i).Y
                        XR = Math.Atan((VRY - VY) / Math.Abs(VRX - X))
                        Exit Try
                    End If
                Next
                For i = 0 To ST.SurfaceR.GetUpperBound(0) - 1
                    If ST.SurfaceR(i).X < X And ST.SurfaceR(i + 1).X >= X Then
                        VRX = ST.SurfaceR(i).X
                        VRY = ST.SurfaceR(i).Y
                        XR = Math.Atan((VRY - VY) / Math.Abs(VRX - X))
                        Exit Try
                    End If
                Next
            Else
                ' Looking right, the test is x_i <= X < x_(i+1), so a point sitting on a vertex
                ' uses the segment to its right.
                For i = 0 To ST.SurfaceR.GetUpperBound(0) - 1
                    If ST.SurfaceR(i).X <= X And ST.SurfaceR(i + 1).X > X Then
                        VRX = ST.SurfaceR(i + 1).X
                        VRY = ST.SurfaceR(i + 1).Y
                        XR = Math.Atan((VRY - VY) / Math.Abs(VRX - X))
                        Exit Try
                    End If
                Next
                For i = 0 To ST.SurfaceL.GetUpperBound(0) - 1
                    If ST.SurfaceL(i).X < X And ST.SurfaceL(i + 1).X >= X Then
                        VRX = ST.SurfaceL(i + 1).X
                        VRY = ST.SurfaceL(i + 1).Y
                        XR = Math.Atan((VRY - VY) / Math.Abs(VRX - X))
                        Exit Try
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        Return XR

    End Function

    ''' <summary>
    ''' Same search as the wall-aware SurfaceAngle_AtX, but VY comes from Y_Surface(X, ST), which
    ''' bridges the gap between the polylines with Find_VALinBetweenX.
    ''' </summary>
    Public Function SurfaceAngle_AtX(ByRef MyN As Integer, ByRef ST As MOD_StageClass.Stage, ByRef LookLeft As Boolean, ByRef X As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        Dim XR As Double = 0.0#
        Dim VRX As Double
        Dim VRY As Double
        Dim VY As Double
        Dim i As Integer

        If ST.SurfaceR Is Nothing Then
            Return SurfaceAngle_AtX_NoWalls(MyN, ST, True, X)
        End If

        Try
            VY = Y_Surface(X, ST)
            If LookLeft = True Then
                For i = 0 To ST.SurfaceL.GetUpperBound(0) - 1
                    If ST.SurfaceL(i).X < X And ST.SurfaceL(i + 1).X >= X Then
                        VRX = ST.SurfaceL(i).X
                        VRY = ST.SurfaceL(i).Y
                        XR = Math.Atan((VRY - VY) / Math.Abs(VRX - X))
                        Exit Try
                    End If
                Next
                For i = 0 To ST.SurfaceR.GetUpperBound(0) - 1
                    If ST.SurfaceR(i).X < X And ST.SurfaceR(i + 1).X >= X Then
                        VRX = ST.SurfaceR(i).X
                        VRY = ST.SurfaceR(i).Y
                        XR = Math.Atan((VRY - VY) / Math.Abs(VRX - X))
                        Exit Try
                    End If
                Next
            Else
                For i = 0 To ST.SurfaceR.GetUpperBound(0) - 1
                    If ST.SurfaceR(i).X <= X And ST.SurfaceR(i + 1).X > X Then
                        VRX = ST.SurfaceR(i + 1).X
                        VRY = ST.SurfaceR(i + 1).Y
                        XR = Math.Atan((VRY - VY) / Math.Abs(VRX - X))
                        Exit Try
                    End If
                Next
                For i = 0 To ST.SurfaceL.GetUpperBound(0) - 1
                    If ST.SurfaceL(i).X < X And ST.SurfaceL(i + 1).X >= X Then
                        VRX = ST.SurfaceL(i + 1).X
                        VRY = ST.SurfaceL(i + 1).Y
                        XR = Math.Atan((VRY - VY) / Math.Abs(VRX - X))
                        Exit Try
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        Return XR

    End Function
    ''' <summary>
    ''' Angle of the chord between the left-polyline elevations at X1 and X2, positive when X2 &gt;
    ''' X1 and the ground at X2 is higher. An exception leaves the function without a Return, so it
    ''' gives 0.
    ''' </summary>
    Public Function SurfaceAngle_X1X2_NoWalls(ByRef MyN As Integer, ByRef X1 As Double, ByRef X2 As Double, ByRef ST As MOD_StageClass.Stage) As Double
        Dim y1 As Double
        Dim y2 As Double
        Try
            y1 = Y_SurfaceNoWalls(MyN, X1, ST)
            y2 = Y_SurfaceNoWalls(MyN, X2, ST)
            Return Math.Atan((y2 - y1) / (X2 - X1))
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Chord angle between X1 and X2 on the wall-aware surface, using the left polyline alone when
    ''' there is no right polyline; an exception gives 0.
    ''' </summary>
    Public Function SurfaceAngle_X1X2(ByRef MyN As Integer, ByRef X1 As Double, ByRef X2 As Double, ByRef ST As MOD_StageClass.Stage, ByRef MyW As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double


        If ST.SurfaceR Is Nothing Then
            Return SurfaceAngle_X1X2_NoWalls(MyN, X1, X2, ST)
        End If

        Dim y1 As Double
        Dim y2 As Double
        Try
            y1 = Y_Surface(MyN, X1, ST, MyW, P3)
            Return Math.Atan((Y_Surface(MyN, X2, ST, MyW, P3) - y1) / (X2 - X1))
        Catch ex As Exception
        End Try
    End Function

End Module

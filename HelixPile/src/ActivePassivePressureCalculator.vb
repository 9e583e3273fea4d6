Imports HelixPile.SeismicCalculationManager
Imports HelixPile.SoilRegionGeometryCalculator

Partial Module MOD_SlopeActivePassive


    Partial Public Class ActivePassivePressureCalculator
#Region "  Phase 1 (MONOTONIC PRESSURE PROFILE)"

        ''' <summary>
        ''' Применяет адаптивное сглаживание артефакта с учетом типа грунтового слоя
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="topNode"></param>
        ''' <param name="bottomNode"></param>
        ''' <param name="IsActiveB"></param>
        ''' <param name="currentSide"></param>
        ''' <param name="P3"></param>
        ''' <param name="DS"></param>
        ''' <param name="Windex"></param>
        ''' <remarks></remarks>
        Private Sub ApplyOscillationFocusedSmoothing(ByRef MyN As Integer, ByRef MyW As WallResults,
                                               ByRef currentSide As Integer, ByRef topNode As Integer, ByRef bottomNode As Integer, ByRef IsActiveB As Boolean,
                                               ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef Windex As Integer)


            ' The thrust is taken before any step so the closing check compares against the
            ' unprocessed diagram.
            Dim startThrust As Double = CalculateWallThrustUpward(MyN, MyW, currentSide, topNode, bottomNode)
            Dim criticalElevations As Double() = GetAllMyCFSCriticalElevations()

            ' ЭТАП 1: Удаление осцилляций с защитой критических зон
            RemoveOscillationsWithLayerAwareness(MyN, MyW, currentSide, topNode, bottomNode, criticalElevations)

            ' ЭТАП 2: Устранение отрицательных давлений
            EliminateNegativePressuresOnly(MyN, MyW, currentSide, topNode, bottomNode, False)

            ' ЭТАП 3: Применение монотонности в безопасных зонах
            ApplyTargetedMonotonicEnforcement(MyN, MyW, currentSide, topNode, bottomNode, criticalElevations,
                     P3, DS, Windex)

            ' ЭТАП 4: Восстановление баланса усилий
            Dim finalThrust As Double = CalculateWallThrustUpward(MyN, MyW, currentSide, topNode, bottomNode)
            ' Rescaling happens only when drift exceeds 2%. Example: 100 falling to 97 is a 3%
            ' drift, so every pressure is multiplied by 100/97.
            If Math.Abs(finalThrust - startThrust) / startThrust > 0.02 Then
                RestoreThrustBalance(MyN, MyW, currentSide, topNode, bottomNode, startThrust, False)
            End If

        End Sub

        ''' <summary>
        ''' Устраняет локальные колебания эпюры давления отдельно в каждом грунтовом слое
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="topNode"></param>
        ''' <param name="bottomNode"></param>
        ''' <remarks></remarks>
        Private Sub RemoveOscillationsWithLayerAwareness(ByRef MyN As Integer, ByRef MyW As WallResults,
                                          ByRef currentSide As Integer, ByRef topNode As Integer, ByRef bottomNode As Integer,
                                          ByRef criticalElevations As Double())
            ' АДАПТИВНАЯ ЗАЩИТА: Сохраняем зоны индивидуально по грунтовым слоям вместо широкого диапазона
            Dim criticalZones As New List(Of Integer())
            ' Each range is the first and last node index of one soil layer. Zones are smoothed
            ' one at a time.
            IdentifySoilIndexRanges(MyN, MyW, currentSide, topNode, bottomNode, criticalZones)

            ' Расширение критической зоны (верхняя - от значения выше до +1 м) (нижняя - от значения ниже до -1 м)
            Dim criticalZoneTop As Double = If(criticalElevations.Length > 0,
                                          criticalElevations(criticalElevations.Length - 1) + 1,
                                          Double.MaxValue)
            ' Index 0 is taken as the lowest and the last entry as the highest, so the list must
            ' be in ascending order. With an empty list the band covers every elevation, and every
            ' zone gets light smoothing.
            Dim criticalZoneBottom As Double = If(criticalElevations.Length > 0,
                                             criticalElevations(0) - 1,
                                             Double.MinValue)

            ' Применяем адаптивное устранение осцилляций по грунтовым слоям
            For Each zone In criticalZones
                ' A difference of at least 2 means three or more nodes, so there is at least one
                ' interior node to smooth.
                If zone(1) - zone(0) >= 2 Then ' Есть достаточно узлов для сглаживания
                    ApplyLayerSpecificOscillationRemoval(MyN, MyW, currentSide,
                     zone(0), zone(1),
                     criticalZoneTop, criticalZoneBottom)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Адаптивное устранение осцилляций в зависимости от критичности зоны
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="startIdx"></param>
        ''' <param name="endIdx"></param>
        ''' <param name="criticalZoneTop"></param>
        ''' <param name="criticalZoneBottom"></param>
        ''' <remarks></remarks>
        Private Sub ApplyLayerSpecificOscillationRemoval(ByRef MyN As Integer, ByRef MyW As WallResults,
                                                   ByRef currentSide As Integer, ByRef startIdx As Integer, ByRef endIdx As Integer,
                                                   ByRef criticalZoneTop As Double, ByRef criticalZoneBottom As Double)
            Dim zoneSize As Integer = endIdx - startIdx + 1
            Dim originalPressures(zoneSize - 1) As Double
            Dim elevations(zoneSize - 1) As Double
            Dim smoothedPressures(zoneSize - 1) As Double

            ' Заполняем массивы данными
            For i As Integer = startIdx To endIdx
                Dim relativeIdx As Integer = i - startIdx
                elevations(relativeIdx) = MyW.RES.EL(i)
                Select Case currentSide
                    Case -1
                        If i = startIdx Then
                            originalPressures(relativeIdx) = MyW.SpLJ(i).R(MyN)
                        ElseIf i = endIdx Then
                            originalPressures(relativeIdx) = MyW.SpLI(i).R(MyN)
                        Else
                            originalPressures(relativeIdx) = (MyW.SpLI(i).R(MyN) + MyW.SpLJ(i).R(MyN)) / 2
                        End If
                    Case 1
                        If i = startIdx Then
                            originalPressures(relativeIdx) = MyW.SpRJ(i).R(MyN)
                        ElseIf i = endIdx Then
                            originalPressures(relativeIdx) = MyW.SpRI(i).R(MyN)
                        Else
                            originalPressures(relativeIdx) = (MyW.SpRI(i).R(MyN) + MyW.SpRJ(i).R(MyN)) / 2
                        End If
                End Select
            Next

            ' The copy keeps the ends and any node that smoothing leaves alone equal to its
            ' sampled value.
            Array.Copy(originalPressures, smoothedPressures, zoneSize)

            ' Определяем уровень критичности зоны
            Dim zoneElevation As Double = (elevations(0) + elevations(zoneSize - 1)) / 2
            Dim zoneCriticality As String

            ' The zone's midpoint elevation alone decides the class. Zones inside the widened band
            ' get the lighter 0.15 blend, and all others get 0.35.
            If zoneElevation <= criticalZoneTop And zoneElevation >= criticalZoneBottom Then
                zoneCriticality = "LIGHT"
            Else
                zoneCriticality = "MODERATE"
            End If

            ' Применяем сглаживание в зависимости от критичности
            Select Case zoneCriticality
                Case "LIGHT"
                    Dim sIntensity As Double = 0.15
                    ApplyLightOscillationSmoothing(originalPressures, smoothedPressures, sIntensity)

                Case "MODERATE"
                    Dim sIntensity As Double = 0.35
                    ApplyModerateOscillationSmoothing(originalPressures, smoothedPressures, sIntensity)
            End Select

            ' Применяем сглаженные значения обратно к конструкции
            For i As Integer = startIdx To endIdx
                Dim relativeIdx As Integer = i - startIdx
                Dim pressure As Double = smoothedPressures(relativeIdx)

                Select Case currentSide
                    Case -1
                        MyW.SpLI(i).R(MyN) = pressure
                        MyW.SpLJ(i).R(MyN) = pressure
                        MyW.SpLI(i).Sp(MyN) = pressure
                        MyW.SpLJ(i).Sp(MyN) = pressure
                    Case 1
                        MyW.SpRI(i).R(MyN) = pressure
                        MyW.SpRJ(i).R(MyN) = pressure
                        MyW.SpRI(i).Sp(MyN) = pressure
                        MyW.SpRJ(i).Sp(MyN) = pressure
                End Select

            Next
        End Sub

        ''' <summary>
        ''' Легкое сглаживание для локальных пиков в активной зоне
        ''' </summary>
        ''' <param name="originalPressures"></param>
        ''' <param name="smoothedPressures"></param>
        ''' <param name="intensity"></param>
        ''' <remarks></remarks>
        Private Sub ApplyLightOscillationSmoothing(ByRef originalPressures As Double(), ByRef smoothedPressures As Double(), ByRef intensity As Double)
            For i As Integer = 1 To originalPressures.Length - 2
                ' Peaks and valleys are judged on the unsmoothed array only, so the result does
                ' not depend on loop order. Plateaus, with equal neighbours, are never touched.
                Dim isLocalPeak As Boolean = originalPressures(i) > originalPressures(i - 1) _
                                        And originalPressures(i) > originalPressures(i + 1)
                Dim isLocalValley As Boolean = originalPressures(i) < originalPressures(i - 1) _
                                         And originalPressures(i) < originalPressures(i + 1)

                If isLocalPeak Or isLocalValley Then
                    Dim avgNeighbors As Double = (originalPressures(i - 1) + originalPressures(i + 1)) / 2
                    ' The divisor is floored at 0.1, which avoids division by zero or a negative
                    ' average. Example: neighbours 10 and 14 (average 12) with value 20 give a
                    ' deviation of 0.67, and the value becomes 0.85*20 + 0.15*12 = 18.8.
                    Dim deviationPercent As Double = Math.Abs(originalPressures(i) - avgNeighbors) / Math.Max(avgNeighbors, 0.1)

                    ' Сглаживаем только значительные пики (>10% отклонения)
                    If deviationPercent > 0.10 Then
                        smoothedPressures(i) = (1.0 - intensity) * originalPressures(i) + intensity * avgNeighbors
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Умеренное сглаживание для пассивной зоны и зон со структурными осцилляциями
        ''' </summary>
        ''' <param name="originalPressures"></param>
        ''' <param name="smoothedPressures"></param>
        ''' <param name="intensity"></param>
        ''' <remarks></remarks>
        Private Sub ApplyModerateOscillationSmoothing(ByRef originalPressures As Double(), ByRef smoothedPressures As Double(), ByRef intensity As Double)
            '     Данный метод включает 2 последовательно выполняемых этапа сглаживания:
            '     1ый этап смешивает давление в точке i со средним значением соседних точек (i-1, i+1)
            '     в пропорции, определяемой коэффициентом сглаживания
            '     2й этап устраняет локальные минимумы-максимумы, оставшиеся после 1го этапа
            ' Этап 1: Вычисляем требуемую сглаживающую силу
            Dim n As Integer = originalPressures.Length
            ' Stage 1 reads only the original values. The first and last nodes keep their values
            ' from the copy made by the caller.
            For i As Integer = 1 To n - 2
                ' Смешиваем давление со средним значением соседних точек
                smoothedPressures(i) = (1.0 - intensity) * originalPressures(i) + intensity * 0.5 * (originalPressures(i - 1) + originalPressures(i + 1))
            Next
            ' Этап 2: Финальная обработка для чистоты эпюры
            For i As Integer = 1 To n - 2
                ' Сглаживаем только очевидные структурные осцилляции (локальные пики и впадины)
                Dim isStructuralPeak As Boolean = smoothedPressures(i) > smoothedPressures(i - 1) _
                                    And smoothedPressures(i) > smoothedPressures(i + 1)
                Dim isStructuralValley As Boolean = smoothedPressures(i) < smoothedPressures(i - 1) _
                                     And smoothedPressures(i) < smoothedPressures(i + 1)

                ' Сглаживаем структурные пики/впадины, заменяя значение средним соседних точек
                If isStructuralPeak Or isStructuralValley Then
                    ' Stage 2 works in place, so a node already replaced feeds the test for the
                    ' next node down. Results depend on this top-to-bottom order.
                    smoothedPressures(i) = (smoothedPressures(i - 1) + smoothedPressures(i + 1)) / 2
                End If
            Next

        End Sub

        ''' <summary>
        ''' Устраняет отрицательные значения давления в эпюре - 
        ''' Метод применяется последовательно и вносит дополнительные действия после завершения сглаживания
        ''' Интенсивность вмешательства минимизируется и сглаживание производится только, если происходит выход 
        ''' полученных на предыдущих этапах давлений за пределы допустимого.
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="currentSide"></param>
        ''' <param name="topNode"></param>
        ''' <param name="bottomNode"></param>
        ''' <param name="IsActive"></param>
        ''' <remarks></remarks>
        Private Sub EliminateNegativePressuresOnly(ByRef MyN As Integer, ByRef MyW As WallResults,
                                           ByRef currentSide As Integer, ByRef topNode As Integer, ByRef bottomNode As Integer, Optional IsActive As Boolean = False)

            ' IsActive chooses which array mirrors R. The mirror is rewritten from R at every
            ' node, not only at the clamped ones.
            If Not IsActive Then
                ' Только устраняем отрицательные давления, не нарушая монотонность
                For i As Integer = topNode To bottomNode
                    Select Case currentSide
                        Case -1
                            If MyW.SpLI(i).R(MyN) < 0 Then MyW.SpLI(i).R(MyN) = 0
                            If MyW.SpLJ(i).R(MyN) < 0 Then MyW.SpLJ(i).R(MyN) = 0
                            MyW.SpLI(i).Sp(MyN) = MyW.SpLI(i).R(MyN)
                            MyW.SpLJ(i).Sp(MyN) = MyW.SpLJ(i).R(MyN)

                        Case 1
                            If MyW.SpRI(i).R(MyN) < 0 Then MyW.SpRI(i).R(MyN) = 0
                            If MyW.SpRJ(i).R(MyN) < 0 Then MyW.SpRJ(i).R(MyN) = 0
                            MyW.SpRI(i).Sp(MyN) = MyW.SpRI(i).R(MyN)
                            MyW.SpRJ(i).Sp(MyN) = MyW.SpRJ(i).R(MyN)

                    End Select
                Next
            Else
                ' Только устраняем отрицательные давления, не нарушая монотонность
                For i As Integer = topNode To bottomNode
                    Select Case currentSide
                        Case -1
                            If MyW.SpLI(i).R(MyN) < 0 Then MyW.SpLI(i).R(MyN) = 0
                            If MyW.SpLJ(i).R(MyN) < 0 Then MyW.SpLJ(i).R(MyN) = 0
                            MyW.SpLI(i).Sa(MyN) = MyW.SpLI(i).R(MyN)
                            MyW.SpLJ(i).Sa(MyN) = MyW.SpLJ(i).R(MyN)

                        Case 1
                            If MyW.SpRI(i).R(MyN) < 0 Then MyW.SpRI(i).R(MyN) = 0
                            If MyW.SpRJ(i).R(MyN) < 0 Then MyW.SpRJ(i).R(MyN) = 0
                            MyW.SpRI(i).Sa(MyN) = MyW.SpRI(i).R(MyN)
                            MyW.SpRJ(i).Sa(MyN) = MyW.SpRJ(i).R(MyN)

                    End Select
                Next
            End If


        End Sub

        ''' <summary>
        ''' ФИНАЛЬНЫЙ ЭТАП: Масштабное применение монотонности в безопасных зонах
        ''' с учетом геологических рисков
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="currentSide"></param>
        ''' <param name="topNode"></param>
        ''' <param name="bottomNode"></param>
        ''' <param name="criticalElevations"></param>
        ''' <param name="P3"></param>
        ''' <param name="DS"></param>
        ''' <param name="Windex"></param>
        ''' <remarks></remarks>
        Private Sub ApplyTargetedMonotonicEnforcement(ByRef MyN As Integer, ByRef MyW As WallResults,
                                                  ByRef currentSide As Integer, ByRef topNode As Integer, ByRef bottomNode As Integer,
                                                  ByRef criticalElevations As Double(),
                                                  ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef Windex As Integer)

            ' Определяем наличие слабых слоев один раз
            Dim hasSoftLayers As Boolean = False
            ' Any failure in the boring lookup or the soft-layer test falls back to sampling node
            ' strengths.
            Try
                Dim testBoringX As Double
                ' The 0.01 offset samples just outside the wall line on the left, or just past the
                ' first right surface point on the right.
                If currentSide <= 0 Then
                    testBoringX = MyW.RES.x - 0.01  ' Левая сторона
                Else
                    testBoringX = DS.Staging(Windex).S(MyN).SurfaceR(0).X + 0.01  ' Правая сторона
                End If

                ' Получаем скважину в точке проверки
                Dim testBoring As Boring = DS.BoringAtX(testBoringX, MyN, P3.Soils, P3.Borings, P3, True)
                ' Проверяем наличие слабых слоев грунта
                hasSoftLayers = SlidingSurface.HasSoftLayersAtBoring(testBoring, MyW, topNode, bottomNode, DS, P3)
            Catch ex As Exception
                hasSoftLayers = DetectSoftLayersSimplified(MyN, MyW, topNode, bottomNode, P3)
            End Try

            ' Находим диапазоны узлов по грунтовым слоям
            Dim safeZones As New List(Of Integer())
            IdentifySoilIndexRanges(MyN, MyW, currentSide, topNode, bottomNode, safeZones)

            ' Расширение критической зоны (верхняя - от значения выше до +2 м) (нижняя - от значения ниже до -2 м)
            Dim criticalZoneTop As Double = If(criticalElevations.Length > 0,
                                          criticalElevations(criticalElevations.Length - 1) + 2,
                                          Double.MaxValue)
            ' With no critical elevations the band spans every elevation, so every node counts as
            ' critical and no zone is changed by this phase. The band is widened by 2 m, where
            ' oscillation removal uses 1 m.
            Dim criticalZoneBottom As Double = If(criticalElevations.Length > 0,
                                             criticalElevations(0) - 2,
                                             Double.MinValue)

            ' Применяем монотонность только в безопасных зонах
            For Each zone In safeZones
                ' A difference of at least 4 means five or more nodes.
                If zone(1) - zone(0) >= 4 Then ' Минимум 5 узлов для эффективного сглаживания
                    ApplyMonotonicToSafeZone(MyN, MyW, currentSide, zone(0), zone(1),
                                        criticalZoneTop, criticalZoneBottom, hasSoftLayers,
                                        P3)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Применяет монотонность в отдельной безопасной зоне
        ''' с адаптивной корректировкой в зависимости от грунтов
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="startIdx"></param>
        ''' <param name="endIdx"></param>
        ''' <param name="criticalZoneTop"></param>
        ''' <param name="criticalZoneBottom"></param>
        ''' <param name="P3"></param>
        ''' <remarks></remarks>
        Private Sub ApplyMonotonicToSafeZone(ByRef MyN As Integer, ByRef MyW As WallResults,
                                         ByRef currentSide As Integer, ByRef startIdx As Integer, ByRef endIdx As Integer,
                                         ByRef criticalZoneTop As Double, ByRef criticalZoneBottom As Double,
                                         ByRef hasSoftLayers As Boolean, ByRef P3 As Project3D_Deep)

            Dim zoneSize As Integer = endIdx - startIdx + 1
            Dim originalPressures(zoneSize - 1) As Double
            Dim elevations(zoneSize - 1) As Double
            Dim soilStrengths(zoneSize - 1) As Double

            ' Собираем данные для анализа
            For i As Integer = startIdx To endIdx
                Dim relativeIdx As Integer = i - startIdx
                elevations(relativeIdx) = MyW.RES.EL(i)
                ' Получаем давление на узле
                Select Case currentSide
                    Case -1
                        originalPressures(relativeIdx) = MyW.SpLI(i).R(MyN)
                    Case 1
                        originalPressures(relativeIdx) = MyW.SpRI(i).R(MyN)
                End Select

                ' Оценка прочности грунта на узле
                soilStrengths(relativeIdx) = EstimateSoilStrengthAtNode(MyN, MyW, i, currentSide, P3)
            Next

            ' Определяем характеристики зоны
            Dim zoneHeight As Double = elevations(0) - elevations(zoneSize - 1)
            ' Soft layers demand a taller zone and a wider clearance before monotonic enforcement
            ' applies.
            Dim minRequiredHeight As Double = If(hasSoftLayers, 8.0, 5.0)
            Dim avgStrength As Double = soilStrengths.Average()
            ' The strength figure is in degrees, so zones averaging 25 or less are left as they
            ' are.
            Dim isRelativelySimpleZone As Boolean = avgStrength > 25.0

            ' Применяем монотонность только если зона достаточно простая
            If isRelativelySimpleZone And zoneHeight >= minRequiredHeight Then
                ' Снизу вверх: давление выше не должно превышать давление ниже
                For i As Integer = zoneSize - 2 To 1 Step -1
                    Dim globalIdx As Integer = startIdx + i
                    Dim currentElevation As Double = elevations(i)

                    ' Расстояния до границ зоны
                    Dim distFromTop As Double = Math.Abs(currentElevation - elevations(0))
                    Dim distFromBottom As Double = Math.Abs(currentElevation - elevations(zoneSize - 1))
                    Dim minDistToCritical As Double = Math.Min(distFromTop, distFromBottom)

                    ' Проверяем, что точка достаточно далеко от критических зон
                    Dim isInCriticalZone As Boolean = (currentElevation <= criticalZoneTop And
                                                   currentElevation >= criticalZoneBottom)

                    ' A node changes only if it lies at least minRequiredHeight from both ends of
                    ' its own zone, so the zone must be about twice that tall before anything
                    ' moves: roughly 10 m, or 16 m with soft layers. Nodes inside the widened
                    ' critical band are never changed.
                    If minDistToCritical >= minRequiredHeight And Not isInCriticalZone And isRelativelySimpleZone Then
                        ' Проверяем, превышает ли давление в точке давление ниже
                        If originalPressures(i) > originalPressures(i + 1) Then
                            ' Понижаем большее значение к значению ниже, смешивая его с
                            ' уменьшенным нижним значением через коэффициент blendCoeff

                            Dim subsidenceCoeff As Double = 0.98
                            Dim subsidence As Double = originalPressures(i + 1) * subsidenceCoeff
                            Dim blendCoeff As Double = 0.3
                            ' Each pass only pulls an excess partly down, so the profile is not
                            ' made strictly monotonic. Example: below 100, here 120: subsidence is
                            ' 98, and the new value is 0.3*98 + 0.7*120 = 113.4.
                            originalPressures(i) = blendCoeff * subsidence + (1.0 - blendCoeff) * originalPressures(i)

                        End If
                    End If
                Next

                ' Применяем сглаженные значения обратно к конструкции
                For i As Integer = startIdx To endIdx
                    Dim relativeIdx As Integer = i - startIdx
                    Dim pressure As Double = originalPressures(relativeIdx)
                    Select Case currentSide
                        Case -1
                            MyW.SpLI(i).R(MyN) = pressure
                            MyW.SpLJ(i).R(MyN) = pressure
                            MyW.SpLI(i).Sp(MyN) = pressure
                            MyW.SpLJ(i).Sp(MyN) = pressure
                        Case 1
                            MyW.SpRI(i).R(MyN) = pressure
                            MyW.SpRJ(i).R(MyN) = pressure
                            MyW.SpRI(i).Sp(MyN) = pressure
                            MyW.SpRJ(i).Sp(MyN) = pressure
                    End Select
                Next
            End If

        End Sub

        ''' <summary>
        ''' Оценивает прочность грунта на узле для принятия решений о сглаживании
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="nodeIndex"></param>
        ''' <param name="currentSide"></param>
        ''' <param name="P3"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function EstimateSoilStrengthAtNode(ByRef MyN As Integer, ByRef MyW As WallResults,
                                        ByRef nodeIndex As Integer, ByRef currentSide As Integer,
                                        ByRef P3 As Project3D_Deep) As Double
            ' Returns a friction-angle-like figure in degrees. An out-of-range index, a missing
            ' soil or any exception gives 30.
            Try
                Dim soilIndex As Integer
                Dim depth As Double
                Dim frAngle As Double
                Dim cohesion As Double
                Dim isCohesiveSoil As Boolean
                Select Case currentSide
                    Case -1
                        soilIndex = MyW.SpLI(nodeIndex).SoilIndex(MyN)
                        depth = MyW.SvL(nodeIndex, MyN)
                        frAngle = MyW.SpLI(nodeIndex).Fr(MyN)
                        cohesion = MyW.SpLI(nodeIndex).c(MyN)
                        isCohesiveSoil = MyW.SpLI(nodeIndex).SoilType(MyN)

                    Case 1
                        soilIndex = MyW.SpRI(nodeIndex).SoilIndex(MyN)
                        depth = MyW.SvR(nodeIndex, MyN)
                        frAngle = MyW.SpRI(nodeIndex).Fr(MyN)
                        cohesion = MyW.SpRI(nodeIndex).c(MyN)
                        isCohesiveSoil = MyW.SpRI(nodeIndex).SoilType(MyN)
                End Select

                ' Получаем свойства грунта
                If soilIndex >= 0 And soilIndex < P3.Soils.Count Then
                    Dim soil As Soil = P3.Soils(soilIndex)
                    If soil IsNot Nothing Then
                        ' The thresholds below are in degrees, so the stored angle goes through
                        ' Mod_Math.DEG first.
                        Dim frAngleDeg As Double = Mod_Math.DEG(frAngle)

                        ' Для мягких глин (фи ~ 0) оцениваем по когезии
                        If frAngleDeg < 5.0 And soil.SoilType = 1 Then
                            ' For near-frictionless soils of SoilType 1, atan(c / depth) expressed
                            ' in degrees stands in for a friction angle. The depth is floored at 1
                            ' so nodes near the surface do not divide by zero. Example: c = 5 at
                            ' depth 10 gives 26.6, and c = 20 at depth 10 gives 63.4, which is
                            ' capped to 35.
                            Dim strengthFromCohesion As Double = Math.Atan(cohesion / Math.Max(depth, 1.0)) * 180 / Math.PI
                            Return Math.Min(strengthFromCohesion, 35.0) ' Ограничиваем сверху
                        Else
                            ' Для сыпучих грунтов или глин с выраженным трением - используем угол трения
                            Return frAngleDeg
                        End If

                    End If
                End If

                ' Fallback - средний грунт
                Return 30.0
            Catch ex As Exception
                ' В случае ошибки возвращаем средние значения
                Return 30.0
            End Try
        End Function

        ''' <summary>
        ''' Упрощенная версия определения слабых грунтов
        ''' Проверяем слабые грунты только по нескольким точкам для меньшего времени выполнения
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="topNode"></param>
        ''' <param name="bottomNode"></param>
        ''' <param name="P3"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DetectSoftLayersSimplified(ByRef MyN As Integer, ByRef MyW As WallResults,
                                          ByRef topNode As Integer, ByRef bottomNode As Integer,
                                          ByRef P3 As Project3D_Deep) As Boolean
            Try
                ' Проверка по нескольким контрольным точкам слабых слоев
                Dim softLayerPoints As Integer = 0
                Dim totalSamplePoints As Integer = 0
                ' Проверяем слабые слои только на каждой 5-й точке
                For i As Integer = topNode To bottomNode
                    ' Only node indices divisible by 5 are sampled, not every fifth node from
                    ' topNode. A range with no such index samples nothing and reports no soft
                    ' layers.
                    If i Mod 5 = 0 Then ' Каждый 5-й узел
                        ' Получаем свойства грунта
                        Dim strengthLeft As Double = EstimateSoilStrengthAtNode(MyN, MyW, i, -1, P3)
                        Dim strengthRight As Double = EstimateSoilStrengthAtNode(MyN, MyW, i, 1, P3)
                        Dim avgStrength As Double = (strengthLeft + strengthRight) / 2

                        ' Если в этой точке есть слабый грунт
                        If avgStrength < 20.0 Then
                            softLayerPoints += 1
                        End If
                        totalSamplePoints += 1
                    End If
                Next

                ' Слабые слои считаются присутствующими, если встречаются более чем в 20% проверенных точек
                Return If(totalSamplePoints > 0, (CDbl(softLayerPoints) / CDbl(totalSamplePoints)) > 0.2, False)
            Catch ex As Exception
                ' On any error the zone is treated as having soft layers, which raises the
                ' required zone height to 8 m.
                Return True ' Безопасный вариант
            End Try
        End Function

#End Region

#Region "PHASE 2 (ACTIVE PROFILE): Восстановление монотонности всей конструкции"

        ''' <summary>
        ''' Рассчитывает суммарное усилие давления грунта на стену (площадь эпюры) до и после
        ''' сглаживания, что позволяет контролировать сохранение суммарного усилия на стену
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="currentSide"></param>
        ''' <param name="topNode"></param>
        ''' <param name="bottomNode"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CalculateWallThrustUpward(ByRef MyN As Integer, ByRef MyW As WallResults,
                                           ByRef currentSide As Integer, ByRef topNode As Integer, ByRef bottomNode As Integer) As Double
            Dim thrust As Double = 0
            Dim hLayer As Double
            Dim p1 As Double
            Dim p2 As Double
            ' Trapezoidal area over the I-face values from the bottom segment up. hLayer is
            ' positive only where elevation falls as the index grows. Example: 10 and 20 over 0.5
            ' m gives 7.5.
            For i As Integer = bottomNode - 1 To topNode Step -1
                hLayer = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
                Select Case currentSide
                    Case -1
                        p1 = MyW.SpLI(i).R(MyN)
                        p2 = MyW.SpLI(i + 1).R(MyN)
                    Case 1
                        p1 = MyW.SpRI(i).R(MyN)
                        p2 = MyW.SpRI(i + 1).R(MyN)
                End Select

                thrust += 0.5 * (p1 + p2) * hLayer
            Next
            Return thrust
        End Function

        ''' <summary>
        ''' ФИНАЛЬНЫЙ ЭТАП: Восстановление суммарного давления грунта (thrust)
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="currentSide"></param>
        ''' <param name="topNode"></param>
        ''' <param name="bottomNode"></param>
        ''' <param name="targetThrust"></param>
        ''' <remarks></remarks>
        Private Sub RestoreThrustBalance(ByRef MyN As Integer, ByRef MyW As WallResults,
                                 ByRef currentSide As Integer, ByRef topNode As Integer, ByRef bottomNode As Integer, ByRef targetThrust As Double, Optional IsActive As Boolean = False)

            Dim currentThrust As Double = CalculateWallThrustUpward(MyN, MyW, currentSide, topNode, bottomNode)
            ' IsActive chooses whether Sp or Sa is scaled along with R. Phase 1 passes False, and
            ' the active interpolation passes True.
            If Not IsActive Then
                If currentThrust > 0 Then
                    ' Uniform scaling keeps the shape and restores the area exactly. A zero or
                    ' negative current thrust leaves the pressures unscaled.
                    Dim mFactor As Double = targetThrust / currentThrust

                    For i As Integer = topNode To bottomNode
                        Select Case currentSide
                            Case -1
                                MyW.SpLI(i).R(MyN) *= mFactor
                                MyW.SpLJ(i).R(MyN) *= mFactor
                                MyW.SpLI(i).Sp(MyN) *= mFactor
                                MyW.SpLJ(i).Sp(MyN) *= mFactor

                            Case 1
                                MyW.SpRI(i).R(MyN) *= mFactor
                                MyW.SpRJ(i).R(MyN) *= mFactor
                                MyW.SpRI(i).Sp(MyN) *= mFactor
                                MyW.SpRJ(i).Sp(MyN) *= mFactor
                        End Select
                    Next
                End If
            Else
                If currentThrust > 0 Then
                    Dim force As Double = targetThrust / currentThrust

                    For i As Integer = topNode To bottomNode
                        Select Case currentSide
                            Case -1
                                MyW.SpLI(i).R(MyN) *= force
                                MyW.SpLJ(i).R(MyN) *= force
                                MyW.SpLI(i).Sa(MyN) *= force
                                MyW.SpLJ(i).Sa(MyN) *= force

                            Case 1
                                MyW.SpRI(i).R(MyN) *= force
                                MyW.SpRJ(i).R(MyN) *= force
                                MyW.SpRI(i).Sa(MyN) *= force
                                MyW.SpRJ(i).Sa(MyN) *= force
                        End Select
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Выполняет сглаживание методом линейной интерполяции по каждому грунтовому слою
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="iTOP"></param>
        ''' <param name="MySide"></param>
        ''' <param name="ST"></param>
        ''' <param name="P3"></param>
        ''' <param name="DS"></param>
        ''' <param name="Windex"></param>
        ''' <remarks></remarks>
        Private Sub AdjustPressuresOnWallEnhancedActive(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef iTOP As Integer, ByRef MySide As Integer,
                                ByRef ST As Stage, ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef Windex As Integer)

            ' Определяем границы обрабатываемой зоны
            Dim iBOTTOM As Integer = MyW.RES.EL.GetUpperBound(0)
            ' An upper bound of at least 2 means three or more nodes. Shorter walls are left
            ' untouched.
            If iBOTTOM >= 2 Then

                ' Устанавливаем диапазон обработки
                Dim startNode As Integer = Math.Max(0, iTOP)
                Dim endNode As Integer = iBOTTOM
                Dim sides As Integer()
                ' A side of 0 processes both sides, left first.
                If MySide = 0 Then
                    sides = {-1, 1}
                Else
                    sides = {MySide}
                End If
                For Each currentSide In sides
                    ApplyLinearInterpolationSmoothing(MyN, MyW, currentSide, startNode, endNode)
                Next

            End If
        End Sub

        ''' <summary>
        ''' Выполняет сглаживание методом линейной интерполяции по каждому грунтовому слою
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="currentSide"></param>
        ''' <param name="topNode"></param>
        ''' <param name="bottomNode"></param>
        ''' <remarks></remarks>
        Private Sub ApplyLinearInterpolationSmoothing(ByRef MyN As Integer, ByRef MyW As WallResults,
                                           ByRef currentSide As Integer, ByRef topNode As Integer, ByRef bottomNode As Integer)

            ' The thrust is captured before interpolation and is the target for the rescale at the
            ' end.
            Dim currentThrust As Double = CalculateWallThrustUpward(MyN, MyW, currentSide, topNode, bottomNode)
            Dim soilLayers As New List(Of Integer())

            ' Сначала получаем соименные индексы грунтов относительно узлов
            IdentifySoilIndexRanges(MyN, MyW, currentSide, topNode, bottomNode, soilLayers)

            ' Обрабатываем каждый грунтовый слой
            For Each layer In soilLayers
                ApplyLinearInterpolationsInLayerSimplified(MyN, MyW, currentSide,
                               layer(0), layer(1))
            Next

            ' EliminateNegativePressuresOnly в конце - ИСПРАВЛЯЕТ проблему отрицательных давлений застрявших между двух положительных
            EliminateNegativePressuresOnly(MyN, MyW, currentSide, topNode, bottomNode, True)

            ' The 2% drift test is the same one used in phase 1.
            If Math.Abs(CalculateWallThrustUpward(MyN, MyW, currentSide, topNode, bottomNode) - currentThrust) / currentThrust > 0.02 Then
                RestoreThrustBalance(MyN, MyW, currentSide, topNode, bottomNode, currentThrust, True)
            End If

        End Sub

        ''' <summary>
        ''' Линейная интерполяция давления внутри грунтового слоя между крайними положительными значениями
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="currentSide"></param>
        ''' <param name="layerTop"></param>
        ''' <param name="layerBottom"></param>
        ''' <remarks></remarks>
        Private Sub ApplyLinearInterpolationToLayer(ByRef MyN As Integer, ByRef MyW As WallResults,
                                                 ByRef currentSide As Integer,
                                                 ByRef layerTop As Integer, ByRef layerBottom As Integer)
            ' Fewer than two nodes cannot be interpolated.
            Dim layerSize As Integer = layerBottom - layerTop + 1
            If layerSize < 2 Then Return

            ' Находим первое положительное значение сверху слоя
            Dim topValueIndex As Integer = -1
            Dim topValue As Double = 0
            Dim toppressure As Double
            For i As Integer = layerTop To layerBottom
                With MyW
                    Select Case currentSide
                        Case -1
                            toppressure = .SpLJ(i).R(MyN)
                        Case 1
                            toppressure = .SpRJ(i).R(MyN)
                    End Select
                End With
                If toppressure > 0 Then
                    topValueIndex = i
                    topValue = toppressure
                    Exit For ' Прерываем цикл после найденного значения - нам не надо продолжать дальше
                End If
            Next

            ' Находим первое положительное значение снизу слоя
            Dim bottomValueIndex As Integer = -1
            Dim bottompressure As Double = 0
            Dim bottomValue As Double
            For i As Integer = layerBottom To layerTop Step -1
                With MyW
                    Select Case currentSide
                        Case -1
                            bottomValue = .SpLI(i).R(MyN)
                        Case 1
                            bottomValue = .SpRI(i).R(MyN)
                    End Select
                End With
                If bottomValue > 0 Then
                    bottomValueIndex = i
                    bottompressure = bottomValue
                    Exit For ' Прерываем цикл после найденного значения - нам не надо продолжать дальше
                End If
            Next
            ' Интерполяция выполняется только если найдены оба положительных значения
            If topValueIndex <> -1 And bottomValueIndex <> -1 Then

                ' When one node holds the only positive value, its two faces are averaged and
                ' written to both.
                If topValueIndex = bottomValueIndex Then
                    ' Если на слое найдено только одно положительное значение,
                    ' то присваиваем узлу среднее из найденных значений
                    Dim pressure As Double = (topValue + bottompressure) / 2
                    Select Case currentSide
                        Case -1
                            MyW.SpLI(topValueIndex).R(MyN) = pressure
                            MyW.SpLJ(topValueIndex).R(MyN) = pressure
                            MyW.SpLI(topValueIndex).Sp(MyN) = pressure
                            MyW.SpLJ(topValueIndex).Sp(MyN) = pressure

                        Case 1
                            MyW.SpRI(topValueIndex).R(MyN) = pressure
                            MyW.SpRJ(topValueIndex).R(MyN) = pressure
                            MyW.SpRI(topValueIndex).Sp(MyN) = pressure
                            MyW.SpRJ(topValueIndex).Sp(MyN) = pressure

                    End Select
                    Return
                End If

                ' Линейная интерполяция между верхним и нижним положительными значениями
                Dim elTop As Double = MyW.RES.EL(topValueIndex) ' элевация верхнего значения
                Dim elBottom As Double = MyW.RES.EL(bottomValueIndex) ' элевация нижнего значения
                Dim tolerance As Double = (elTop - elBottom)

                ' Equal elevations at the two ends give no span, so nothing is interpolated.
                If tolerance > 0 Then
                    For i As Integer = topValueIndex To bottomValueIndex
                        Dim el As Double = MyW.RES.EL(i)
                        ' Example: elTop 10, elBottom 6 and el 8 give ratio 0.5, so pressures 20
                        ' and 40 interpolate to 30. Nodes outside the two found indices keep their
                        ' values.
                        Dim ratio As Double = (elTop - el) / tolerance 'Относительное положение текущего узла
                        Dim interpolatedpressure As Double = topValue + ratio * (bottompressure - topValue) 'Вычисляем значение по линейной интерполяции

                        ' At the layer ends only the face inside this layer is written. The other
                        ' face belongs to the neighbouring layer and is left as is.
                        If i = layerTop Then
                            Select Case currentSide
                                Case -1
                                    MyW.SpLJ(i).R(MyN) = interpolatedpressure
                                    MyW.SpLJ(i).Sp(MyN) = interpolatedpressure
                                Case 1
                                    MyW.SpRJ(i).R(MyN) = interpolatedpressure
                                    MyW.SpRJ(i).Sp(MyN) = interpolatedpressure

                            End Select
                        ElseIf i = layerBottom Then
                            Select Case currentSide
                                Case -1
                                    MyW.SpLI(i).R(MyN) = interpolatedpressure
                                    MyW.SpLI(i).Sp(MyN) = interpolatedpressure
                                Case 1
                                    MyW.SpRI(i).R(MyN) = interpolatedpressure
                                    MyW.SpRI(i).Sp(MyN) = interpolatedpressure
                            End Select
                        Else
                            Select Case currentSide
                                Case -1
                                    MyW.SpLI(i).R(MyN) = interpolatedpressure
                                    MyW.SpLJ(i).R(MyN) = interpolatedpressure
                                    MyW.SpLI(i).Sp(MyN) = interpolatedpressure
                                    MyW.SpLJ(i).Sp(MyN) = interpolatedpressure
                                Case 1
                                    MyW.SpRI(i).R(MyN) = interpolatedpressure
                                    MyW.SpRJ(i).R(MyN) = interpolatedpressure
                                    MyW.SpRI(i).Sp(MyN) = interpolatedpressure
                                    MyW.SpRJ(i).Sp(MyN) = interpolatedpressure

                            End Select
                        End If
                    Next
                End If
            End If

        End Sub

#End Region

    End Class

End Module

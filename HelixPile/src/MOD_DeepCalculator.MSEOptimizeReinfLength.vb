' Searches for an Lfix value for a group of supports that lifts the sliding check, and optionally
' the bearing check, above the required factors. It steps a trial Lfix from a lower to an upper
' bound. At each step it writes the value to every support in the group, reshapes the soil zones
' those supports cross and moves nearby surface surcharge edges to the supports' new back end. It
' then runs MSE_SlidingCheck and, if that passes, MSE_BearingCapacityCheck. On success the changed
' geometry stays in DS; on failure the saved zones, surcharge edges and lengths are written back.
Imports System.Math

Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple

        Public Shared Function MSE_OptimizeReinfLength(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyI As ProjectInformation, ByRef ST As Stage, ByRef Windex As Integer, ByRef DR_SIDE As Integer, ByRef P3 As Project3D_Deep, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef GWT As GroundWaterStageData, ByRef Wres As WallResults, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, Optional ByRef ReqFSsliding As Double = -1, Optional ByRef ReqFSbearing As Double = -1) As Boolean

            ' Both required factors default to -1, meaning not supplied, so at least one must be
            ' given. With only bearing given, the sliding test compares against -1.
            If ReqFSsliding < 0 And ReqFSbearing < 0 Then Return False
            Dim SearchTypes As New List(Of Integer)
            SearchTypes.Add(8)
            SearchTypes.Add(9)
            SearchTypes.Add(10)
            Dim iSP As New List(Of Integer)
            ' Collects the supports with type codes 8, 9 and 10 on this wall and side; an empty
            ' group ends the search.
            iSP = DS.ReturnSupportList(Windex, SearchTypes, MyN, True, True, DR_SIDE)
            If iSP.Count = 0 Then Return False
            ' The original Lfix values are kept in iSP order so a failed search can put them back.
            Dim Lfix0 As New List(Of Double)
            For ii As Integer = 0 To iSP.Count - 1
                Lfix0.Add(DS.Supports(iSP(ii)).Lfix)
            Next

            'Lfix

            Dim i As Integer = DS.ReturnCriticalGeoSupportIndex(iSP, MyN)
            ' Lower limit from the critical support: its stress ratio times its current Lfix, plus
            ' 10%. Example: ratio 1.2 and Lfix 5 give 6.6.
            Dim LFixCrit As Double = DS.Supports(i).StressCheckGEO(MyN) * DS.Supports(i).Lfix * 1.1
            Dim H As Double = ST.WallTopActive - ST.WallBottomActive
            If H = 0.0 Then Return False
            Dim dStep As Double = 1.0
            ' A UnitSystem value above 1 uses half-size steps.
            If DS.ProjectInfo.UnitSystem > 1 Then dStep = 0.5
            ' Math.Round with no mode rounds halves to even, so H = 5 gives 2, not 3. Example: H =
            ' 6 and dStep = 1 give bounds 3 and 9; with LFixCrit 6.6 the bounds become 6.6 and
            ' 12.6.
            Dim Lfix1 As Double = Math.Round(0.5 * H, 0)
            Lfix1 = Math.Max(Lfix1, dStep)
            Dim Lfix2 As Double = Math.Round(1.5 * H, 0)
            Lfix2 = Math.Max(Lfix2, 1.5 * dStep)
            If Lfix1 < LFixCrit Then
                Lfix1 = LFixCrit
                Lfix2 = Lfix1 + H
            End If
            ' Zones are found from the original lengths, before any trial value is written.
            Dim SZindexes As List(Of Integer) = ListOfInteresectedSoilZonesMSE(iSP, DS, MyN)

            'SZ zones
            Dim SZ0 As New List(Of SoilZone)
            If SZindexes IsNot Nothing Then
                For Each SZi As Integer In SZindexes
                    ' Clones keep the zones' original shapes for the restore at the end.
                    SZ0.Add(DS.SoilZones(SZi).Clone)
                Next
            End If

            'Surfaces Loads
            Dim x As Double = DS.Supports(iSP(0)).X - (DS.Supports(iSP(0)).Lfix + DS.Supports(iSP(0)).Lfree) * Math.Cos(RAD(DS.Supports(iSP(0)).Angle))
            Dim StripSur As List(Of Surcharge) = DS.ListOfSurfaceSurchargesWithClosePointX(x, -1)
            Dim StripSurIndexes As List(Of Integer) = DS.ListOfSurfaceSurchargesIndexesWithClosePointX(x)

            'SurChargrs
            Dim iStripSur As New List(Of Integer)
            Dim StripSur0 As New List(Of Surcharge)
            If StripSur IsNot Nothing Then
                For Each S As Surcharge In StripSur
                    With S
                        ' Each surcharge is tagged by the edge that meets x, to 3 decimals: 0
                        ' moves X1 and 1 moves X2 on every trial.
                        If (Math.Round(.X(0), 3) = Math.Round(x, 3)) Then
                            iStripSur.Add(0)
                        Else
                            iStripSur.Add(1)
                        End If
                    End With
                    StripSur0.Add(S.Clone)
                Next
            End If

            'XYZ
            Dim Z As Double
            Dim Y As Double
            Dim B As Double

            'XML
            Dim WALL_XML_Result As MyXML_Result

            For dLfix As Double = Lfix1 To Lfix2 Step dStep

                ' The outer i is reused here as the loop variable; its critical index is no longer
                ' needed.
                For Each i In iSP
                    DS.Supports(i).Lfix = dLfix
                Next
                ' Y and Z give the first support's back end for the trial length. Z may later be
                ' replaced by the ground elevation.
                Y = DS.Supports(iSP(0)).X - (DS.Supports(iSP(0)).Lfix + DS.Supports(iSP(0)).Lfree) * Math.Cos(RAD(DS.Supports(iSP(0)).Angle))
                Z = DS.Supports(iSP(0)).Z - (DS.Supports(iSP(0)).Lfix + DS.Supports(iSP(0)).Lfree) * Math.Sin(RAD(DS.Supports(iSP(0)).Angle))

                'SZ
                If DS.SoilZones IsNot Nothing AndAlso DS.SoilZones.Count > 0 AndAlso iSP.Count > 1 AndAlso SZindexes IsNot Nothing Then
                    Dim i1 As Integer = iSP.Count - 1

                    For Each SZi As Integer In SZindexes
                        'last SUP
                        B = DS.Supports(iSP(i1)).X - (DS.Supports(iSP(i1)).Lfix + DS.Supports(iSP(i1)).Lfree) * Math.Cos(RAD(DS.Supports(iSP(i1)).Angle))
                        ' SZ.PT is the zone's own point list in DS, so the edits below change the
                        ' live zone.
                        Dim SZ As SoilZone = DS.SoilZones(SZi)
                        SZ.SetMinMaxXY()

                        ' Here the first and last back ends line up. A four-point zone then just
                        ' moves points 0 and 3 to 0.01 past Y, with point 0 lifted to the ground
                        ' surface.
                        If Math.Round(B, 3) = Math.Round(Y, 3) Then
                            If SZ.PT.Count = 4 Then
                                Dim Yz As Double = Y + 0.01
                                Z = Y_SurfaceGeneral(MyN, Yz, DS, P3)
                                SZ.PT(0) = New Dpoint With {.X = Yz, .Y = Z}
                                SZ.PT(3) = New Dpoint With {.X = Yz, .Y = SZ.PT(3).Y}

                            Else

                                ' A zone with exactly two lowest points is rebuilt as a stepped
                                ' edge; other zones are left unchanged.
                                Dim IdxList As List(Of Integer) = SZ.FindPointIndexAtY(SZ.yMin)

                                If IdxList.Count = 2 Then
                                    ' Drops every point after the second lowest point, then moves
                                    ' that point to 0.01 past the last support's back end.
                                    SZ.PT.RemoveRange(IdxList(1) + 1, SZ.PT.Count - IdxList(1) - 1)
                                    B += 0.01
                                    SZ.PT(IdxList(1)) = New Dpoint With {.X = B, .Y = SZ.yMin}
                                    ' Walks from the last support to the first and adds one point
                                    ' per back end, each 0.01 further out. Math.Min keeps X from
                                    ' moving back past an earlier step.
                                    For ii As Integer = i1 To 0 Step -1
                                        Dim Bi As Double = DS.Supports(iSP(ii)).X - (DS.Supports(iSP(ii)).Lfix + DS.Supports(iSP(ii)).Lfree) * Math.Cos(RAD(DS.Supports(iSP(ii)).Angle)) + 0.01
                                        Dim Zi As Double = DS.Supports(iSP(ii)).Z - (DS.Supports(iSP(ii)).Lfix + DS.Supports(iSP(ii)).Lfree) * Math.Sin(RAD(DS.Supports(iSP(ii)).Angle))
                                        B = Math.Min(Bi, B)
                                        SZ.PT.Add(New Dpoint With {.X = B, .Y = Zi})
                                    Next

                                    ' The first point is lifted to the ground surface at the final
                                    ' step's X, which closes the zone's top.
                                    Dim Zs As Double = Y_SurfaceGeneral(MyN, B, DS, P3)
                                    SZ.PT(0) = New Dpoint With {.X = B, .Y = Zs}
                                End If
                            End If
                        Else
                            ' Same stepped rebuild as above, used when the first and last back
                            ' ends differ.
                            Dim IdxList As List(Of Integer) = SZ.FindPointIndexAtY(SZ.yMin)

                            If IdxList.Count = 2 Then
                                SZ.PT.RemoveRange(IdxList(1) + 1, SZ.PT.Count - IdxList(1) - 1)
                                B += 0.01
                                SZ.PT(IdxList(1)) = New Dpoint With {.X = B, .Y = SZ.yMin}
                                For ii As Integer = i1 To 0 Step -1
                                    Dim Bi As Double = DS.Supports(iSP(ii)).X - (DS.Supports(iSP(ii)).Lfix + DS.Supports(iSP(ii)).Lfree) * Math.Cos(RAD(DS.Supports(iSP(ii)).Angle)) + 0.01
                                    Dim Zi As Double = DS.Supports(iSP(ii)).Z - (DS.Supports(iSP(ii)).Lfix + DS.Supports(iSP(ii)).Lfree) * Math.Sin(RAD(DS.Supports(iSP(ii)).Angle))
                                    B = Math.Min(Bi, B)
                                    SZ.PT.Add(New Dpoint With {.X = B, .Y = Zi})
                                Next

                                Dim Zs As Double = Y_SurfaceGeneral(MyN, B, DS, P3)
                                SZ.PT(0) = New Dpoint With {.X = B, .Y = Zs}
                            End If
                        End If

                    Next
                End If

                'surcharge
                If StripSur IsNot Nothing AndAlso StripSur.Count > 0 Then
                    Dim i1 As Integer = 0
                    Dim j As Integer
                    i1 = StripSur.Count - 1
                    For j = 0 To i1
                        ' Moves the edge tagged earlier to the new back end Y, then lets
                        ' Recheck_SurchargeXY adjust the surcharges.
                        Select Case iStripSur(j)
                            Case 0
                                StripSur(j).X1 = Y
                            Case 1
                                StripSur(j).X2 = Y
                        End Select
                    Next
                    Call Recheck_SurchargeXY(StripSur, DS.ProjectInfo, DS.Staging(Windex).S(MyN), DS, Project3D)
                End If

                ' A fresh result object per trial keeps output from earlier trials out of this
                ' check.
                WALL_XML_Result = New MyXML_Result

                'EVALUATE STAGE -----------

                If MSE_SlidingCheck(MyN, DS, MyI, ST, Windex, DR_SIDE, P3, MySoils, tempUserCode, GWT, Wres, SoilCase1, UseStandardFactorB, StandardFactor, WALL_XML_Result) > ReqFSsliding Then
                    If ReqFSbearing > 0 Then

                        If MSE_BearingCapacityCheck(MyN, DS, MyI, ST, Windex, DR_SIDE, P3, MySoils, tempUserCode, GWT, Wres, SoilCase1, UseStandardFactorB, StandardFactor, WALL_XML_Result, ST.FS_ROT_MSE) > ReqFSbearing Then
                            ' Returns with the trial Lfix, reshaped zones and moved surcharges
                            ' left in DS.
                            Return True
                        End If
                    Else
                        Return True
                    End If
                End If

            Next

            ' No trial passed: restores zone shapes from the clones and surcharge X1/X2 by index.
            ' This assumes the surcharge list and index list come back in the same order.
            If SZindexes IsNot Nothing Then
                For ii As Integer = 0 To SZ0.Count - 1
                    DS.SoilZones(SZindexes(ii)) = SZ0(ii).Clone
                Next
                If StripSur IsNot Nothing Then
                    For ii As Integer = 0 To StripSur0.Count - 1
                        DS.Surcharges(StripSurIndexes(ii)).X1 = StripSur0(ii).X1
                        DS.Surcharges(StripSurIndexes(ii)).X2 = StripSur0(ii).X2
                    Next
                End If
            End If
            ' Restores each support's Lfix in the order saved at the start.
            For ii As Integer = 0 To iSP.Count - 1
                DS.Supports(iSP(ii)).Lfix = Lfix0(ii)
            Next
            Return False
        End Function


        ''' <summary>
        ''' For each support, finds the point halfway along Lfix behind Lfree and looks up the soil
        ''' zones holding it. Indexes are added once each, in first-seen order; with no hits the
        ''' list is empty, not Nothing.
        ''' </summary>
        Public Shared Function ListOfInteresectedSoilZonesMSE(ByRef iSP As List(Of Integer), ByRef DS As DesignSection, ByRef MyN As Integer) As List(Of Integer)

            ListOfInteresectedSoilZonesMSE = New List(Of Integer)
            For Each M As Integer In iSP
                Dim X As Double = DS.Supports(M).X - (0.5 * DS.Supports(M).Lfix + DS.Supports(M).Lfree) * Math.Cos(RAD(DS.Supports(M).Angle))
                Dim Z As Double = DS.Supports(M).Z - (0.5 * DS.Supports(M).Lfix + DS.Supports(M).Lfree) * Math.Sin(RAD(DS.Supports(M).Angle))
                Dim SZI = SoilZone.ReturnSoilRegionListAtPoints(X, Z, DS.SoilZones, MyN)
                If SZI IsNot Nothing Then
                    For Each fMySI As Integer In SZI
                        If ListOfInteresectedSoilZonesMSE.Contains(fMySI) = False Then ListOfInteresectedSoilZonesMSE.Add(fMySI)
                    Next
                End If
            Next

        End Function

    End Class

End Module

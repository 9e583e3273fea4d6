' Builds axial load–displacement curves for helical piles by pairing a plate bearing curve with
' one friction curve per stress-point segment, then combining them into a single pile-head
' response stored in HRES.PYresponse(MyN). The tension cylinder routine and the non-helical plate
' routine both find the pile start by stepping back from HP.X/Y/Z along the inclined axis. Both
' then measure every plate and segment as a straight-line distance from that start, and give each
' segment an axial stiffness in PYvalue. SetYinputForPYresponse must run before the iterator so
' the displacement input matches the curves being combined. Tension results are negated so uplift
' reads as negative displacement.
Imports System.Math

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

#Region "Settlements - Detailed Cylinder Mode Plate Mode Detailed Plate Mode PM SM"

        ''' <summary>
        ''' Tension settlement in cylinder mode. Segments beyond the reference plate take shaft
        ''' friction, and segments up to it take cylinder friction. The result is trimmed at
        ''' Settlement_Ymax and negated.
        ''' </summary>
        Public Sub PerformSettlementAnalysis_CylinderDetailedModeTension(ByRef MyN As Integer, ByRef DS1 As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef H As Helical_Anchor, ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef HRES As HelicalPileResults, ByVal OptIncludeExternalRC As Boolean)

            ' Pile start point: step back Lfree+Lfix along the axis. Angle sets the vertical and
            ' horizontal split, and AnglePlan divides the horizontal part between X and Y.
            Dim myZ = HP.Z - (HP.Lfree + HP.Lfix) * Sin(HP.Angle * PI / 180)
            Dim myX = HP.X - (HP.Lfree + HP.Lfix) * Cos(HP.Angle * PI / 180) * Cos(RAD(HP.AnglePlan))
            Dim myY = HP.Y - (HP.Lfree + HP.Lfix) * Cos(HP.Angle * PI / 180) * Sin(RAD(HP.AnglePlan))

            Dim PY() As PYresponse
            Dim ndivision As Integer = 10


            ' The reference plate is the one at the upper bound of MyPlates, so PLates and x1 both
            ' equal that index, because endBOT is 0.
            Dim initialTOP As Integer = HP.MyPlates.GetUpperBound(0)
            Dim endBOT As Integer = 0
            Dim PLates As Integer = initialTOP - endBOT

            ' The tip curve uses the tension ultimate capacity for load case MyN and that plate's
            ' area Ah.
            Dim TIPPLATE As Double = HRES.MyPlates(PLates).CAPGEOULT_TENS(MyN)
            Dim ATIP As Double = HP.MyPlates(PLates).Ah
            Dim EXPshaft As Double = HA.Settlement_Shaft_EXP
            Dim RMshaft As Double = HA.Settlement_Shaft_RM
            Dim SoilResistanceTypeShaft As Integer = 3

            Dim PYplate(PLates) As PYresponse
            Dim k As Integer

            Dim x1 As Integer = PLates


            With PYplate(x1)
                ' Builds a curve that rises to TIPPLATE in ndivision steps, with the 0.99 ratio,
                ' no uplift offset and a tip spring factor of 1.
                PassPtoPYresponse(PYplate(x1), TIPPLATE, ndivision, 0.99, False, 0, 1)

                Dim myDist As Double = 1.0#
                ' When disturbance is enabled, the elastic response of this plate is scaled by the
                ' tension disturbance factor for index x1. Otherwise the factor stays at 1.
                If HA.ConsiderDisturbanceEffects = True Then
                    myDist = PlateInstallationDisturb.Return_Installation_Distrurbance_EL_Tension(x1)
                End If

                SetPYresponse_Plate(MyN, PYplate(x1), HRES.MyPlates(x1), TIPPLATE, ATIP, myDist, HA, SoilResistanceTypeShaft, True, False, 0, HP)
            End With

            k = x1
            ' POS of every plate is its straight-line distance from the pile start, so plates and
            ' stress points share one coordinate.
            PYplate(k).POS = Math.Sqrt(((HP.MyPlates(k).X - myX) ^ 2) + ((HP.MyPlates(k).Z - myZ) ^ 2) + ((HP.MyPlates(k).Y - myY) ^ 2))

            If x1 > 0 Then
                For k = 0 To x1 - 1
                    PYplate(k).POS = Math.Sqrt(((HP.MyPlates(k).X - myX) ^ 2) + ((HP.MyPlates(k).Z - myZ) ^ 2) + ((HP.MyPlates(k).Y - myY) ^ 2))
                Next
            End If

            ' Nominal shaft diameter, which is replaced by the grout diameter when the shaft is
            ' grouted.
            Dim mpH As Double = H.Dp
            If HP.ShaftIsGrouted = True Then mpH = HP.ShaftGroutDiameter


            ' ConvDX converts the diameter unit so the perimeter matches the friction integration.
            Dim PerimeterH As Double = PI * mpH * DS1.ProjectInfo.ConvDX
            'correct the perimeter
            If HP.ShaftIsGrouted = False Then
                If H.SectionType <> 0 Then
                    PerimeterH = H.PerimeterUser * DS1.ProjectInfo.ConvDX
                End If
            End If

            ' With N+1 stress points there are N segments, so PY and PYvalue are sized to N.
            Dim vPYresponsePOINT As Integer = HRES.StressPoints(MyN).Z.GetUpperBound(0)

            ReDim PY(vPYresponsePOINT - 1)

            Dim indexPY As Integer = -1

            Dim PYvalue(vPYresponsePOINT - 1) As Double
            Dim Tmed_Int As Double
            Dim SUM_TMednt As Double = 0.0#
            Dim SUM_POSnt As Double = 0.0#


            ' checklength marks piles whose perimeter changes along the length. These are
            ' limited-length grout, external pipe, external RC, or drilled-displacement piles with
            ' fins.
            Dim checklength As Boolean = False
            If HP.ShaftIsGrouted = True Then
                If HP.ShaftGroutLimitLength = True Then
                    checklength = True
                End If
            End If
            If H.HasExternalPipe = True Then
                checklength = True
            End If
            If H.HasExternalRC = True Then
                checklength = True
            End If
            If HP.GeneralType = enumHelicalPileType.Drilled_Displacement Then
                If Not HP.MyFins Is Nothing Then
                    If HP.MyFins.Count > 0 Then
                        checklength = True
                    End If
                End If
            End If

            Dim TOTSHAFT As Double = 0.0#
            Dim TOTCYLINDER As Double
            Dim POS As Double

            Dim TmedSL As Double
            Dim PointDEPTH As Double

            ' Segments are walked from the last stress point back to the first. PY(0) therefore
            ' holds the segment between points N-1 and N.
            For k = vPYresponsePOINT To 1 Step -1

                indexPY += 1
                POS = 0.0#
                Tmed_Int = 0.0#

                ' The segment's position is the distance from the pile start to its upper point
                ' k-1.
                PY(indexPY).POS = Math.Sqrt((HRES.StressPoints(MyN).X(k - 1) - myX) ^ 2 + (HRES.StressPoints(MyN).Z(k - 1) - myZ) ^ 2 + (HRES.StressPoints(MyN).Y(k - 1) - myY) ^ 2)

                Dim iscylinder As Boolean = False
                ' The split is made against the reference plate's POS.
                If PY(indexPY).POS > PYplate(x1).POS Then
                    Tmed_Int = 0.0#
                    ' A varying perimeter is averaged over the segment's two end points, for
                    ' example (0.30+0.40)/2 = 0.35.
                    If checklength = True Then
                        Dim xd1 As Double
                        Dim xd2 As Double
                        xd1 = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), k - 1, H, DS1, HP, Nothing)
                        xd2 = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), k, H, DS1, HP, Nothing)

                        PerimeterH = 0.5 * (xd1 + xd2)
                    End If
                    Tmed_Int = IntegrateStressPointsShaftFriction(HRES.StressPoints(MyN), k - 1, k, PerimeterH, POS)
                    TOTSHAFT += Tmed_Int
                Else
                    If checklength = True Then
                        Dim xd1 As Double
                        Dim xd2 As Double
                        xd1 = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), k - 1, H, DS1, HP, Nothing)
                        xd2 = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), k, H, DS1, HP, Nothing)

                        PerimeterH = 0.5 * (xd1 + xd2)
                    End If

                    ' The cylinder integration takes no perimeter argument. POS is returned by
                    ' reference, as in the shaft branch.
                    Tmed_Int = IntegrateStressPointsCylinderFriction(HRES.StressPoints(MyN), k - 1, k, POS, DS1.ProjectInfo)
                    iscylinder = True
                    TOTCYLINDER += Tmed_Int
                End If

                ' The running totals are not read later in this routine.
                SUM_TMednt += Tmed_Int
                SUM_POSnt += POS

                With PY(indexPY)
                    PassPtoPYresponse(PY(indexPY), Tmed_Int, ndivision, 0.99, False, 0, 1)
                    If Tmed_Int > 0 Then
                        ' The modulus from the soil layer at point k, at the effective stress of
                        ' point k-1, is divided by 2(1+v). This gives the shear modulus G =
                        ' E/(2(1+ν)) used by the friction spring.
                        TmedSL = SoilModel_ReturnE(HRES.StressPoints(MyN).SL(k), HRES.StressPoints(MyN).SVeff(k - 1), False) / (2 * (1 + HRES.StressPoints(MyN).SL(k).v))

                        If iscylinder = False Then

                            ' Limited-length grout uses the local diameter at point k, divided by
                            ' ConvDX. Other shafts use mpH.
                            If HP.ShaftIsGrouted = True And HP.ShaftGroutLimitLength = True Then

                                Dim MyDia = Return_ShaftGroutDiameterAtPoint(HRES.StressPoints(MyN), k, H, DS1, HP, OptIncludeExternalRC, Nothing)
                                Dim RatioMyDia = MyDia / DS1.ProjectInfo.ConvDX

                                SetPYresponse_ShaftFriction(PY(indexPY), TmedSL, PerimeterH, RatioMyDia, SoilResistanceTypeShaft, Tmed_Int, POS, DS1.ProjectInfo, HP.MyPlates(0).D, EXPshaft, RMshaft, HRES.StressPoints(MyN).SL(k).Model, HRES.StressPoints(MyN).SL(k).UseStrainSoftening, HRES.StressPoints(MyN).SL(k), RatioMyDia, HA, HP)
                            Else
                                SetPYresponse_ShaftFriction(PY(indexPY), TmedSL, PerimeterH, mpH, SoilResistanceTypeShaft, Tmed_Int, POS, DS1.ProjectInfo, HP.MyPlates(0).D, EXPshaft, RMshaft, HRES.StressPoints(MyN).SL(k).Model, HRES.StressPoints(MyN).SL(k).UseStrainSoftening, HRES.StressPoints(MyN).SL(k), mpH, HA, HP)
                            End If

                        Else
                            ' The cylinder segment uses its own diameter from D_Cylinder, indexed
                            ' by segment order rather than by k.
                            Dim mythisD As Double = HRES.StressPoints(MyN).D_Cylinder(indexPY)
                            Dim MyPER = PI * mythisD * DS1.ProjectInfo.ConvDX

                            SetPYresponse_ShaftFriction(PY(indexPY), TmedSL, MyPER, mythisD, SoilResistanceTypeShaft, Tmed_Int, POS, DS1.ProjectInfo, HP.MyPlates(0).D, EXPshaft, RMshaft, HRES.StressPoints(MyN).SL(k).Model, HRES.StressPoints(MyN).SL(k).UseStrainSoftening, HRES.StressPoints(MyN).SL(k), mythisD, HA, HP)

                        End If

                    End If
                End With
                ' Segments whose integration returned a zero POS keep a zero PYvalue.
                If POS > 0 Then
                    PointDEPTH = StressPointDistanceFromPileStart(HP, HRES.StressPoints(MyN), k - 1)
                    PYvalue(indexPY) = Kaxial_Shaft(MyN, H, POS, HA, DS1.ProjectInfo, HA.Settlement_IncludeCorrosion, True, PointDEPTH, HP, HRES)
                End If
            Next

            ' Axial stiffness of the free length, evaluated at a depth 1.0 above the end of Lfree.
            ' It is passed to the iterator as the head spring.
            Dim QshaftFree As Double = Kaxial_Shaft(MyN, H, HP.Lfree, HA, DS1.ProjectInfo, HA.Settlement_IncludeCorrosion, True, HP.Lfree - 1.0#, HP, HRES)

            ' The other plates share the reference plate's y grid. Their P arrays are freshly
            ' ReDim'd, so they hold zeros and carry no load.
            If x1 > 0 Then
                Dim Ndepth = PYplate(x1).y.GetUpperBound(0)
                For k = 0 To x1 - 1
                    ReDim PYplate(k).P(Ndepth)
                    Array_Copy(PYplate(x1).y, PYplate(k).y, 0)
                Next
            End If
            Dim MYND As Integer = 10
            Dim YIN() As Double

            ' MYND sets the number of displacement divisions for the combined input YIN.
            SetYinputForPYresponse(PYplate, PY, MYND, YIN)

            ' Combines the plate curves, the segment friction curves and stiffnesses, and the
            ' free-length stiffness into the pile-head curve for load case MyN.
            IterateSettlementsDetailedMethod_TENSION(HRES.PYresponse(MyN), PYplate, PY, PYvalue, QshaftFree, YIN)

            Dim MyYmaxSettlements As Double = HA.Settlement_Ymax

            ' Trims the response at the first displacement above Settlement_Ymax and keeps that
            ' point. For y = 0, 0.5, 1.2, 2.0 with Ymax = 1.0, three points remain.
            Dim BB As Integer = HRES.PYresponse(MyN).y.GetUpperBound(0)
            For k = 0 To BB
                If HRES.PYresponse(MyN).y(k) > MyYmaxSettlements Then
                    ReDim Preserve HRES.PYresponse(MyN).y(k)
                    ReDim Preserve HRES.PYresponse(MyN).P(k)
                    Exit For
                End If
            Next

            ' Negates displacements so tension movement is reported with opposite sign to
            ' compression.
            Array_Multiply(HRES.PYresponse(MyN).y, -1.0#)

        End Sub

        ''' <summary>
        ''' Builds a pile curve point by point from the base curve. Springs add displacement in
        ''' series under the load carried so far, and shaft curves add load in parallel at the
        ''' current displacement.
        ''' </summary>
        Public Sub IterateSettlements_SimpleCylinderMode(ByRef PY As PYresponse, ByRef PYbase As PYresponse, ByRef PYshaft As PYresponse, ByRef kShaft As Double, ByRef kFree As Double, ByRef PYshaftFriction As PYresponse, ByRef KshaftFriction As Double)

            ' The result has as many points as PYbase, and PY is resized to match.
            Dim Ndepth As Integer = PYbase.y.GetUpperBound(0)

            ResizePYresponse(PY, Ndepth)

            ' The first point is forced to zero load and zero displacement.
            PY.y(0) = 0
            PY.P(0) = 0


            For k As Integer = 1 To Ndepth

                ' Each step starts from the base load and displacement at the same index.
                Dim tY As Double = PYbase.y(k)
                Dim tP As Double = PYbase.P(k)

                ' The shaft spring shortens under the base load only, because it is applied before
                ' any shaft resistance is added.
                If kShaft > 0 Then
                    Dim dy As Double = DX_Spring(tP, kShaft)
                    tY += dy
                End If

                ' Shaft resistance is read from PYshaft at the already shifted displacement.
                Dim dP As Double = ReturnPatY(PYshaft, tY)
                tP += dP

                ' A friction curve with zero load at index 1 is treated as absent.
                ' PYshaftFriction.P must therefore have at least two entries.
                If PYshaftFriction.P(1) > 0 Then
                    Dim dfriction As Double = ReturnPatY(PYshaftFriction, tY)
                    tP += dfriction

                    If KshaftFriction > 0 Then
                        Dim dy As Double = DX_Spring(tP, KshaftFriction)
                        tY += dy
                    End If

                End If

                ' The free-length spring is applied last, so it carries the full accumulated load
                ' tP.
                If kFree > 0 Then
                    Dim dy As Double = DX_Spring(tP, kFree)
                    tY += dy
                End If

                PY.P(k) = tP
                PY.y(k) = tY

            Next

        End Sub

        ''' <summary>
        ''' Settlement of a pile with a single tip plate and non-helical shaft sections, in
        ''' compression or tension. The choice of load and tip behaviour depends on
        ''' OptPerformTension.
        ''' </summary>
        Public Sub PerformSettlementAnalysis_PlateModeNH(ByRef MyN As Integer, ByRef DS1 As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef OptPerformTension As Boolean, ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef HRES As HelicalPileResults, ByRef P3 As Project3D_Deep)

            ' Pile start point, computed the same way as in the cylinder routine.
            Dim myZ = HP.Z - (HP.Lfree + HP.Lfix) * Sin(HP.Angle * PI / 180)
            Dim myX = HP.X - (HP.Lfree + HP.Lfix) * Cos(HP.Angle * PI / 180) * Cos(RAD(HP.AnglePlan))
            Dim myY = HP.Y - (HP.Lfree + HP.Lfix) * Cos(RAD(HP.Angle)) * Sin(RAD(HP.AnglePlan))

            Dim PY() As PYresponse
            Dim ndivision As Integer = 10

            Dim endBOT As Integer = 0

            ' Compression capacity and area of the tip plate by default. The tension branch below
            ' replaces the capacity.
            Dim TIPPLATE As Double = HRES.MyTipPlate.CAPGEOULT(MyN)
            Dim ATIP As Double = HRES.MyTipPlate.Ah
            Dim DTIP As Double = HRES.MyTipPlate.D
            Dim EXPshaft As Double = HA.Settlement_Shaft_EXP
            Dim RMshaft As Double = HA.Settlement_Shaft_RM
            Dim SoilResistanceTypeShaft As Integer = 3

            Dim PYplate(endBOT) As PYresponse
            Dim k As Integer

            Dim x1 As Integer = 0

            Dim ZfactorTension As Integer = 1
            Dim ZUpliftOffset As Double = 0.0#
            Dim ZUpliftON As Boolean = False

            Dim tipFactor As Double = 1.0#

            'NB Important Assign the TIP Plates Pult
            If OptPerformTension = True Then
                ' Tension uses the tension capacity, and ZfactorTension = -1 is passed to
                ' Kaxial_NH.
                TIPPLATE = HRES.MyTipPlate.CAPGEOULT_TENS(MyN)
                ATIP = HRES.MyTipPlate.Ah
                ZfactorTension = -1
            Else
                ' Compression enables the uplift offset, taken from the tip plate's net past
                ' pressure for this load case.
                ZUpliftON = True
                ZUpliftOffset = HRES.MyTipPlate.ReturnNetPastPressure(MyN)
                If HA.ConsiderDisturbanceEffects = True Then
                    If PlateInstallationDisturb Is Nothing = False Then
                        tipFactor = PlateInstallationDisturb.Return_Installation_Distrurbance_EL(0)
                    End If
                End If

                ' A custom tip response overrides any disturbance factor, because it is checked
                ' second.
                If HA.ConsiderCustomTipResponse = True Then
                    tipFactor = HA.mTipElasticResponse
                End If

            End If
            ' Tip spring factor given to PassPtoPYresponse. An unassigned tip soil gets 1e6 in
            ' tension or 1e8 in compression. A compression PultGEO above 50000 converted force
            ' units gets 1e9, and all other cases stay at 1.
            Dim SpringTip As Double = 1#
            If OptPerformTension = True Then
                If HRES.MyTipPlate.MySL(MyN).SoilType = enumSoilType.NOT_ASSIGNED Then
                    SpringTip = 1000000
                End If
            Else
                If HRES.MyTipPlate.MySL(MyN).SoilType = enumSoilType.NOT_ASSIGNED Then
                    SpringTip = 100000000
                ElseIf HRES.PultGEO(MyN) > 50000 * DetermineUnitConvertorForce(2, DS1.ProjectInfo.UnitSystem) Then
                    SpringTip = 1000000000
                End If
            End If

            With PYplate(x1)
                ' The plate curve includes the uplift flag, the offset and the tip spring factor
                ' chosen above.
                PassPtoPYresponse(PYplate(x1), TIPPLATE, ndivision, 0.99, ZUpliftON, ZUpliftOffset, SpringTip)

                Call SetPYresponse_Plate(MyN, PYplate(x1), HRES.MyTipPlate, TIPPLATE, ATIP, tipFactor, HA, SoilResistanceTypeShaft, True, ZUpliftON, ZUpliftOffset, HP)

            End With

            ' The tip curve is also stored on MyTipPlate.MyPY for this load case.
            Array_Copy(PYplate(x1).P, HRES.MyTipPlate.MyPY(MyN).P, -1.0#)
            Array_Copy(PYplate(x1).y, HRES.MyTipPlate.MyPY(MyN).y, -1.0#)


            Dim vPYresponsePOINT As Integer = HRES.StressPoints(MyN).Z.GetUpperBound(0)

            ReDim PY(vPYresponsePOINT - 1)

            Dim indexPY As Integer = -1

            Dim PYvalue(vPYresponsePOINT - 1) As Double
            Dim Tmed_Int As Double
            Dim TOTSHAFT As Double = 0.0#
            Dim POS As Double

            Dim PerimeterH As Double
            For k = vPYresponsePOINT To 1 Step -1

                indexPY += 1
                Tmed_Int = 0.0#

                POS = 0.0#

                ' The segment perimeter is the mean of the stored perimeters at its two ends.
                Dim N1 As Double = HRES.StressPoints(MyN).PER(k - 1)
                Dim N2 As Double = HRES.StressPoints(MyN).PER(k)
                PerimeterH = 0.5F * (N1 + N2)

                Tmed_Int = Me.IntegrateStressPointsShaftFriction(HRES.StressPoints(MyN), k - 1, k, PerimeterH, POS)
                TOTSHAFT += Tmed_Int

                With PY(indexPY)
                    PassPtoPYresponse(PY(indexPY), Tmed_Int, ndivision, 0.99, False, 0, 1)

                End With

                ' Shear modulus E/(2(1+v)) for the layer at point k, computed for every segment.
                ' It is used only when friction is positive.
                Dim TmedSL As Double = SoilModel_ReturnE(HRES.StressPoints(MyN).SL(k), HRES.StressPoints(MyN).SVeff(k - 1), True) / (2 * (1 + HRES.StressPoints(MyN).SL(k).v))

                If Tmed_Int > 0 Then

                    ' The friction spring uses the larger of the shaft and fin diameters at point
                    ' k.
                    Dim Dp1 As Double = HRES.StressPoints(MyN).D_Shaft(k)
                    Dp1 = Max(Dp1, HRES.StressPoints(MyN).D_FINS(k))
                    Dim MyDia As Double = Dp1
                    SetPYresponse_ShaftFriction(PY(indexPY), TmedSL, PerimeterH, MyDia, SoilResistanceTypeShaft, Tmed_Int, POS, DS1.ProjectInfo, DTIP, EXPshaft, RMshaft, HRES.StressPoints(MyN).SL(k).Model, HRES.StressPoints(MyN).SL(k).UseStrainSoftening, HRES.StressPoints(MyN).SL(k), MyDia, HA, HP)

                End If

                Dim myX22 = HRES.StressPoints(MyN).X(k - 1)
                Dim myY22 = HRES.StressPoints(MyN).Y(k - 1)
                Dim myZ22 = HRES.StressPoints(MyN).Z(k - 1)

                ' POS is the distance from the pile start to the segment's upper point k-1.
                PY(indexPY).POS = Math.Sqrt(((myX22 - myX) ^ 2) + ((myZ22 - myZ) ^ 2) + ((myY22 - myY) ^ 2))

                'insert here for each soil point the axial capacity

                If POS > 0 Then
                    ' This value is not used by either Kaxial_NH call below.
                    Dim dPoint As Double = StressPointDistanceFromPileStart(HP, HRES.StressPoints(MyN), k - 1)

                    ' A tapered segment scales stiffness by mDF, the ratio of its diameter at
                    ' percentageL along the section to the section's nominal diameter.
                    If HP.Li(HRES.StressPoints(MyN).Lid(k - 1)).IsTampered = True Then
                        Dim mDF = NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(k - 1)).getD(HRES.StressPoints(MyN).percentageL(k - 1), HP.Li(HRES.StressPoints(MyN).Lid(k - 1)).PreviousSection, True) / NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(k - 1)).getD()

                        PYvalue(indexPY) = Kaxial_NH(NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(k - 1)), P3, POS, DS1.ProjectInfo, ZfactorTension, True, mDF)
                    Else
                        PYvalue(indexPY) = Kaxial_NH(NonHelicalSections(HRES.StressPoints(MyN).NHsectionID(k - 1)), P3, POS, DS1.ProjectInfo, ZfactorTension, False, 1)
                    End If
                End If

            Next
            ' Max(10, 10) gives 10 divisions for the displacement input.
            Dim mND As Integer = Max(ndivision, 10)
            Dim YinShaft() As Double

            SetYinputForPYresponse(PYplate, PY, mND, YinShaft)

            ' A free-length stiffness of 0 is passed, so no head spring is added here.
            IterateSettlementsDetailedMethod(HRES.PYresponse(MyN), PYplate, PY, PYvalue, 0, YinShaft, False, 25)

            ' In tension the displacements are negated.
            If OptPerformTension = True Then
                Array_Multiply(HRES.PYresponse(MyN).y, -1.0#)

                With HRES.PYresponse(MyN)
                    Dim nn As Integer = .y.GetUpperBound(0)
                    ' A trailing zero-displacement point is dropped. This requires at least two
                    ' points, otherwise the nn-1 bound becomes -1.
                    If .y(nn) = 0 Then
                        ReDim Preserve .y(nn - 1)
                        ReDim Preserve .P(nn - 1)
                    End If

                End With
            End If

        End Sub


#End Region
    End Class
End Module

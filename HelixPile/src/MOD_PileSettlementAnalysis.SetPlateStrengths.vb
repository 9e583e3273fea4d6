' Computes the geotechnical capacities of each helical plate and of the shaft tip for one stage,
' and returns the sum of their design compression values. It first makes sure SP has plate
' positions and that HRES.MyPlates holds one result object per plate, each with a slot for every
' stage. Each plate then has its geometry copied and its area set, and CalculatePlateCapGEO_ULT is
' called for tension and then compression. The plate results are scaled by a user factor or by
' disturbance factors, uplift is capped by the cone weight, and both are divided by a bearing
' factor. The tip is then placed at the shaft end and handled in the same way, with its geometry
' also copied into SP.MyTipPlate.
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Helical counterpart of SetTipPlate_StrengthsNH: ultimate and design bearing (compression)
        ''' and uplift (tension) capacities of every positioned plate of SP (HRES.MyPlates, plate 0 the
        ''' lead) and of the shaft tip (HRES.MyTipPlate), for stage MyN. Plate areas are the
        ''' anchor's effective helix areas; virtual plates (external RC) use their full circle and
        ''' are left out of the cylinder. Returns the sum of the design plate and tip capacities,
        ''' also written to QDES.
        ''' </summary>
        Public Function SetPlate_Strengths(ByVal MyN As Integer, ByRef ST As Stage, ByRef H As Helical_Anchor, ByRef TB As Tieback,
                             ByRef SP As Helical_Pile, ByRef MyB As Boring, ByRef GWT As GroundWaterStageData, ByVal MyU As Integer,
                             ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS1 As DesignSection,
                             ByRef GammaBearing As Double, ByRef GammaShaft As Double, ByRef QDES As Double,
                             ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef HP As Helical_Pile,
                             ByRef HA As Helical_Analysis_Settings, ByRef HRES As HelicalPileResults, ByRef P3 As Project3D_Deep,
                             ByVal UseSoilBond As Boolean) As Double
            SP.IncludeShaftFriction = HA.IncludeShaftFriction
            ' Plates are generated only when missing. nP is an upper bound, so there are nP+1
            ' plates; an empty array gives -1 and the loop below is skipped.
            If SP.MyPlates Is Nothing Then SP.GeneratePlatePositions(H, False)
            Dim nP As Integer = SP.MyPlates.GetUpperBound(0)
            ' The stage count comes from the tip's capacity array, so new plate results get the
            ' same number of stage slots.
            Dim nSt As Integer = HRES.MyTipPlate.CAPGEO.GetUpperBound(0)
            If HRES.MyPlates Is Nothing OrElse HRES.MyPlates.GetUpperBound(0) < nP Then
                ' n0 is the first index without a result. ReDim Preserve keeps the existing
                ' results; for example, 2 existing results and nP = 3 create only entries 2 and 3.
                Dim n0 As Integer = If(HRES.MyPlates Is Nothing, 0, HRES.MyPlates.Length)
                ReDim Preserve HRES.MyPlates(nP)
                For i As Integer = n0 To nP
                    HRES.MyPlates(i) = New MOD_Helical.HelicPlateResults
                    HRES.MyPlates(i).RedimStages(nSt)
                Next
            End If
            Dim ConvDX As Double = DS1.ProjectInfo.ConvDX
            ' Installation effects on Su (adhesion of the soil-bond model) only where soil bond is used.
            Dim SuInstall As Boolean = UseSoilBond AndAlso HA.UseSoilBonds
            QDES = 0

            For i As Integer = 0 To nP
                Dim PP As HelicPlatePositioned = SP.MyPlates(i)
                Dim R As MOD_Helical.HelicPlateResults = HRES.MyPlates(i)
                R.X = PP.X : R.Z = PP.Z : R.Y = PP.Y
                R.D = PP.D : R.T = PP.T : R.Pitch = PP.Pitch : R.H = PP.H
                R.IsRectangular = PP.Shape <> HelicPlatePositioned.SHAPE_CIRCULAR
                R.DoNotConsiderInCylinder = PP.IsVirtualPlate
                ' Virtual plates, and anchors with no plate definitions, use the full circle of D
                ' converted by ConvDX. For example, D·ConvDX = 0.3 gives π·0.09/4 ≈ 0.0707.
                If PP.IsVirtualPlate OrElse H.MyPlates Is Nothing OrElse H.MyPlates.Length = 0 Then
                    PP.Ah = Math.PI * (PP.D * ConvDX) ^ 2 / 4
                Else
                    ' With UseDifferentPlates, plate i uses definition i, clamped to the last
                    ' definition when there are more plates than definitions. Otherwise every
                    ' plate uses definition 0.
                    Dim HPl As Helical_Plate = H.MyPlates(If(H.UseDifferentPlates, Math.Min(i, H.MyPlates.GetUpperBound(0)), 0))
                    PP.Ah = HPl.AhelixEffective
                    ' A stored effective area of zero or less is recalculated from the shaft
                    ' diameter Dp.
                    If PP.Ah <= 0 Then PP.Ah = HPl.RecalculateArea(H.Dp, DS1.ProjectInfo)
                End If
                R.Ah = PP.Ah
                Dim XL As MyXML_Result = R.MyXML(MyN)
                Dim QT As Double
                ' Uplift first (stored by the routines in CAPGEOULT_TENS), then bearing.
                CalculatePlateCapGEO_ULT(R, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, QT, XL, "PL." & (i + 1), HA, HP, SuInstall, -1, P3)
                R.CAPGEOULT(MyN) = CalculatePlateCapGEO_ULT(R, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, QT, XL, "PL." & (i + 1), HA, HP, SuInstall, 1, P3)

                ' A custom tip response and the disturbance factors exclude each other; only one
                ' branch ever scales the plate.
                If HA.ConsiderCustomTipResponse Then
                    ' A factor of exactly 1 is skipped, so no neutral line is written to the
                    ' report.
                    If HA.mTipBaseResistance <> 1 Then
                        XL.Add_SimpleEqual("M", "D.Comp", Math.Round(HA.mTipBaseResistance, 3), " user factor for plate response")
                        R.CAPGEOULT(MyN) *= HA.mTipBaseResistance
                        R.CAPGEOULT_TENS(MyN) *= HA.mTipBaseResistance
                    End If
                ElseIf HA.ConsiderDisturbanceEffects AndAlso PlateInstallationDisturb IsNot Nothing Then
                    ' The lead plate (0) is undisturbed; trailing plates pass through soil the
                    ' earlier ones already cut.
                    Dim M As Double = PlateInstallationDisturb.Return_Installation_Distrurbance(i)
                    Dim MT As Double = PlateInstallationDisturb.Return_Installation_Distrurbance_Tension(i)
                    ' When either factor differs from 1, both are applied; for example, M = 0.9
                    ' and MT = 1 still multiply tension by 1.
                    If M <> 1 Or MT <> 1 Then
                        XL.Add_SimpleText("Installation effects considered:")
                        XL.Add_SimpleEqual("M", "D.Comp", Math.Round(M, 3), " disturbance factor for compression")
                        XL.Add_SimpleEqual("M", "D.Tension", Math.Round(MT, 3), " disturbance factor for tension")
                        R.CAPGEOULT(MyN) *= M
                        R.CAPGEOULT_TENS(MyN) *= MT
                    End If
                End If

                ' The uplift cone (Cone Uplift Resistance Options; method -1 ignores it): the plate's
                ' uplift is at most the weight of the soil cone above it.
                If HA.UpliftConeMethod >= 0 Then
                    Dim Wcone As Double = ConeWedgeWeightResistance(R, SP, DS1, MyN, MySoils, tempUserCode, HA, P3)
                    XL.Add_SimpleEqual("W", "cone", Math.Round(Wcone, Project3D.GeneralInfo.RoundF), GeneralInfo.UnitF & " (weight of the uplift cone)")
                    ' Only tension is capped. For example, an uplift of 120 and a cone weight of
                    ' 90 leave 90.
                    R.CAPGEOULT_TENS(MyN) = Math.Min(R.CAPGEOULT_TENS(MyN), Wcone)
                End If

                Dim GB As Double = GammaBearing
                ' The AASHTO factor is the reciprocal of the tip resistance factor for the plate's
                ' soil; for example, 0.5 gives GB = 2. Because "And" evaluates both sides, S(0) is
                ' read even without AASHTO definitions.
                If tempUserCode.HasAASHTOdefs And tempUserCode.S(0).RiskBasedMethodForPileCapacity = 0 Then
                    Dim PileType As Integer = DS1.Return_SoilCodePileType(MyN, DS1, SP.PileInstallMethod)
                    GB = 1 / tempUserCode.PileR_AASHTO(PileType).Return_TipResist(R.MySL(MyN).SoilType, PileType)
                    XL.Add_SimpleEqual("AASHTO Safety factor on bearing " & GREEK_GAMMA, "bearing", Math.Round(GB, 3), " soil " & R.MySL(MyN).Name)
                End If
                ' Zero or negative factors are treated as no reduction, which keeps the divisions
                ' below valid.
                If GB <= 0 Then GB = 1
                R.CAPGEO(MyN) = R.CAPGEOULT(MyN) / GB
                ' Tension uses the same bearing factor as compression.
                R.CAPGEO_TENS(MyN) = R.CAPGEOULT_TENS(MyN) / GB
                XL.Add_TwoParameterFractionExtended("Q", "PL." & (i + 1) & ".DES", "Q", "PL." & (i + 1) & ".ULT", "", GREEK_GAMMA, "Bearing", "", Math.Round(R.CAPGEO(MyN), Project3D.GeneralInfo.RoundF), GeneralInfo.UnitF, Math.Round(R.CAPGEOULT(MyN), Project3D.GeneralInfo.RoundF), 0, 0, Math.Round(GB, 3))
                XL.Add_TwoParameterFractionExtended("Q", "PL." & (i + 1) & ".DES.T", "Q", "PL." & (i + 1) & ".ULT.T", "", GREEK_GAMMA, "Bearing", "", Math.Round(R.CAPGEO_TENS(MyN), Project3D.GeneralInfo.RoundF), GeneralInfo.UnitF, Math.Round(R.CAPGEOULT_TENS(MyN), Project3D.GeneralInfo.RoundF), 0, 0, Math.Round(GB, 3))
                ' Only design compression enters QDES; design tension stays in the plate result.
                QDES += R.CAPGEO(MyN)
            Next

            ' Shaft tip: open end of the helical shaft below the lead plate.
            Dim ang As Double = SP.Angle * Math.PI / 180, pl As Double = SP.AnglePlan * Math.PI / 180
            ' The tip lies Lfix+Lfree from the head, along the installation angle from horizontal
            ' and the plan angle. At 90 degrees, Z drops by the full length and X and Y barely
            ' change.
            With HRES.MyTipPlate
                .X = SP.X - (SP.Lfix + SP.Lfree) * Math.Cos(ang) * Math.Cos(pl)
                .Z = SP.Z - (SP.Lfix + SP.Lfree) * Math.Sin(ang)
                .Y = SP.Y - (SP.Lfix + SP.Lfree) * Math.Cos(ang) * Math.Sin(pl)
                .D = H.Dp : .Pitch = 0
                ' The tip area is the full circle of the shaft diameter Dp, and its pitch is set
                ' to zero.
                .Ah = Math.PI * (H.Dp * ConvDX) ^ 2 / 4
                If SP.MyTipPlate Is Nothing Then SP.MyTipPlate = New HelicPlatePositioned
                ' Copying position, diameter and area to SP.MyTipPlate lets later code that reads
                ' SP see the same tip geometry.
                SP.MyTipPlate.X = .X : SP.MyTipPlate.Z = .Z : SP.MyTipPlate.Y = .Y
                SP.MyTipPlate.D = .D : SP.MyTipPlate.Ah = .Ah
                If HA.IncludeTipResistance Then
                    Dim QT As Double
                    ' The tip is computed in compression only, with installation effects on Su
                    ' turned off.
                    .CAPGEOULT(MyN) = CalculatePlateCapGEO_ULT(HRES.MyTipPlate, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, QT, .MyXML(MyN), "TIP", HA, HP, False, 1, P3)
                    ' The tip divides by GammaBearing directly and never by the AASHTO factor used
                    ' for the plates.
                    .CAPGEO(MyN) = .CAPGEOULT(MyN) / If(GammaBearing > 0, GammaBearing, 1)
                    .MyXML(MyN).Add_TwoParameterFractionExtended("Qtip", "Comp.DES", "Q", "Comp.ULT", "", GREEK_GAMMA, "Bearing", "", Math.Round(.CAPGEO(MyN), Project3D.GeneralInfo.RoundF), GeneralInfo.UnitF, Math.Round(.CAPGEOULT(MyN), Project3D.GeneralInfo.RoundF), 0, 0, Math.Round(GammaBearing, 3))
                Else
                    ' Zeroing clears any earlier value for this stage, so the tip adds nothing to
                    ' QDES.
                    .CAPGEO(MyN) = 0
                    .CAPGEOULT(MyN) = 0
                End If
                QDES += .CAPGEO(MyN)
            End With
            ' The returned value equals QDES, which is also passed back through the ByRef
            ' argument.
            Return QDES
        End Function
    End Class
End Module

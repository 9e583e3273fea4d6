' Two routines of the pile settlement calculator. The first adds up side resistance along the
' cylinder enclosed between helical plates. The second places and sizes the tip of a non-helical
' pile and derives its ultimate and design bearing. Return_CylinderGEO builds a diameter profile
' over the stress points from plate positions, shaft, external pipe, grout and external RC, writes
' it to SP.D_Cylinder, then integrates perimeter times SP.tf_cylinder between the plates.
' SetTipPlate_StrengthsNH copies tip geometry into both HRES.MyTipPlate and SP.MyTipPlate, then
' applies in order the ultimate capacity, an optional AASHTO factor, a user or disturbance factor
' and PREDUCTION, logging each step to MyXML(MyN) before returning the design value.
Option Explicit On

Imports HelixPile.Mod_Math
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_Structures
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_XmlResults
Partial Module MOD_PileSettlementAnalysis


    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Returns the side resistance of the cylinder between the plates, and as a side effect
        ''' fills SP.D_Cylinder for every stress point. SP.tf_cylinder must already hold a value for
        ''' each stress point index. A pile whose plate array has upper bound 0 has no cylinder and
        ''' returns 0.
        ''' </summary>
        Public Function Return_CylinderGEO(ByRef H As Helical_Anchor, ByRef DS As MOD_DesignSection.DesignSection, ByRef SP As StressPoint, ByRef HP As Helical_Pile) As Double
            Dim Dp As Double = H.Dp
            Dim PG = DS.ProjectInfo
            Dim iFrom As Integer = HP.MyPlates.GetUpperBound(0)
            If iFrom = 0 Then Return 0
            ' A virtual last plate counts only when it lies within 2.5 plate diameters of its
            ' neighbour. With D = 0.3 the limit is 0.75 times ConvDX, so a gap of 1.0 drops it and
            ' the cylinder ends at the previous plate.
            If HP.MyPlates(iFrom).IsVirtualPlate Then
                Dim DL = Math.Sqrt((HP.MyPlates(iFrom).X - HP.MyPlates(iFrom - 1).X) ^ 2 + (HP.MyPlates(iFrom).Z - HP.MyPlates(iFrom - 1).Z) ^ 2 + (HP.MyPlates(iFrom).Y - HP.MyPlates(iFrom - 1).Y) ^ 2)
                If DL > HP.MyPlates(iFrom).D * 2.5 * PG.ConvDX Then
                    iFrom -= 1
                End If
            End If

            ' SPD holds the diameter at each stress point and SPDiPipe its distance from the first
            ' stress point; both are sized from SP.Z.
            Dim MyN As Integer = SP.Z.GetUpperBound(0)
            Dim SPD(MyN) As Double
            Dim SPDiPipe(MyN) As Double
            Dim f As Integer

            ' DP_LP and SPDISt form the plate table of distance from the first stress point and
            ' equivalent diameter. They are filled in reverse plate order, so index 0 belongs to
            ' MyPlates(iFrom).
            Dim DP_LP(iFrom) As Double
            Dim SPDISt(iFrom) As Double
            Dim i As Integer
            Dim ZW = Dp * PG.ConvDX
            ' -1 means unset; each value is read only under the same flag that assigns it.
            Dim Zgroutpipe As Double = -1
            Dim ZPIPE As Double = -1

            If H.HasExternalPipe Then
                ZPIPE = H.ExternalPipe.Dp * PG.ConvDX
            End If
            If HP.ShaftIsGrouted Then
                Zgroutpipe = Math.Max(ZW, HP.ShaftGroutDiameter * PG.ConvDX)
            End If
            ' An external RC replaces the grout diameter set just above with RC.H.
            If H.HasExternalRC Then
                Zgroutpipe = H.RC.H * PG.ConvDX
            End If


            For f = iFrom To 0 Step -1
                i = iFrom - f
                DP_LP(i) = Math.Sqrt((SP.X(0) - HP.MyPlates(f).X) ^ 2 + (SP.Z(0) - HP.MyPlates(f).Z) ^ 2 + (SP.Y(0) - HP.MyPlates(f).Y) ^ 2)
                SPDISt(i) = HP.MyPlates(f).D * PG.ConvDX
                With HP.MyPlates(f)
                    ' Non-circular plates become a circle of equal perimeter. A square of side 0.3
                    ' gives 4 × 0.3 / π ≈ 0.382, and a holed circle uses a perimeter of 2D + 2B.
                    If .Shape = PlateShape.circle_hole Then
                        SPDISt(i) = (2 * (SPDISt(i)) + 2 * .B * PG.ConvDX) / Math.PI
                    ElseIf .Shape = PlateShape.PolygonShape Then
                        SPDISt(i) = 2 * (.Bext + 0.5 * (.B + .Bext) * PG.ConvDX) / Math.PI
                    ElseIf .Shape = PlateShape.Square Then
                        SPDISt(i) = 4 * SPDISt(i) / Math.PI
                    End If
                End With
            Next

            Dim LLG As Double = -1
            ' With a limited grout length, grout ends ShaftGrout_Offset short of the last stress
            ' point. An external RC instead ends at Lexternal.
            If HP.ShaftIsGrouted And HP.ShaftGroutLimitLength Then
                LLG = StressPointDistanceFromStart(MyN, SP) - HP.ShaftGrout_Offset
            End If
            If H.HasExternalRC Then
                LLG = HP.Lexternal
            End If

            'InterpolateData
            For f = 0 To MyN
                ' The branches rely on DP_LP rising with its index. Points before the first table
                ' plate take the shaft diameter, and a point equal to it at 5 decimals takes that
                ' plate's diameter. Points at or beyond the last plate take the last plate's
                ' diameter, and points between are read from the plate table by Find_VALatX.
                SPDiPipe(f) = StressPointDistanceFromStart(f, SP)
                If SPDiPipe(f) < DP_LP(0) Then
                    SPD(f) = ZW
                ElseIf Math.Round(SPDiPipe(f), 5) = Math.Round(DP_LP(0), 5) Then
                    SPD(f) = SPDISt(0)
                ElseIf SPDiPipe(f) >= DP_LP(iFrom) Then
                    SPD(f) = SPDISt(iFrom)
                Else
                    Find_VALatX(DP_LP, SPDISt, SPDiPipe(f), SPD(f), 0)
                End If

                ' Shaft, pipe and grout act as lower bounds through Math.Max. The external RC step
                ' below instead replaces the value outright within LLG, even when it is smaller.
                SPD(f) = Math.Max(SPD(f), ZW)
                If H.HasExternalPipe Then
                    If SPDiPipe(f) <= HP.Lexternal Then SPD(f) = Math.Max(SPD(f), ZPIPE)
                End If

                If HP.ShaftIsGrouted Then
                    If HP.ShaftGroutLimitLength Then
                        If SPDiPipe(f) <= LLG Then
                            SPD(f) = Math.Max(SPD(f), Zgroutpipe)
                        End If
                    Else
                        SPD(f) = Math.Max(SPD(f), Zgroutpipe)
                    End If
                End If
                If H.HasExternalRC Then
                    If SPDiPipe(f) <= LLG Then
                        SPD(f) = Zgroutpipe
                    End If
                End If

                ' Stored in ConvLD units, while SPD stays in ConvDX units for the integral below.
                SP.D_Cylinder(f) = SPD(f) * PG.ConvLD
            Next

            ' The profile ends are pinned after the loop: distance 0 at the head and Lfix + Lfree
            ' at the tip. The tip diameter becomes the last plate's, never below the shaft, and
            ' the tip's D_Cylinder is rewritten to match.
            f = 0
            SPDiPipe(0) = 0
            f = MyN
            SPDiPipe(MyN) = HP.Lfix + HP.Lfree
            SPD(MyN) = Math.Max(SPDISt(iFrom), ZW)
            SP.D_Cylinder(f) = SPD(f) * PG.ConvLD

            Dim FPP(MyN) As Double
            Dim IBetAr(MyN) As Double

            ' IBetAr(f) is the slope of the profile surface between points f-1 and f, found from
            ' their distances and radii. The first point has no predecessor, so 0 gives cos = 1.
            IBetAr(0) = 0
            For f = 1 To MyN
                IBetAr(f) = FindAnglefromX(SPDiPipe(f - 1), SPD(f - 1) / 2, SPDiPipe(f), SPD(f) / 2)
            Next
            For f = 0 To MyN
                ' Resistance per unit length is the perimeter π·D times the unit shaft resistance.
                ' It is scaled by |cos| of the profile slope, so a tapering stretch counts only
                ' its projection.
                FPP(f) = SPD(f) * SP.tf_cylinder(f) * Math.PI * Math.Abs(Math.Cos(IBetAr(f)))
            Next
            ' Only the stretch between the first and last table plates is integrated, so the
            ' profile outside them adds nothing to the result.
            Return Integral_Array(SPDiPipe, FPP, DP_LP(0), DP_LP(iFrom))
        End Function
        ''' <summary>
        ''' Places the tip of a non-helical pile, sizes its bearing area and returns the design tip
        ''' capacity, also written to QDES. All results go to index MyN of the HRES.MyTipPlate
        ''' arrays.
        ''' </summary>
        Public Function SetTipPlate_StrengthsNH(ByRef P3 As Project3D_Deep, _
                               ByVal MyN As Integer,
                             ByRef ST As MOD_StageClass.Stage, _
                             ByRef TB As MOD_Tiebacks.Tieback,
                             ByRef SP As Helical_Pile,
                             ByRef MyB As MOD_BoringClass.Boring,
                             ByRef GWT As MODwater.GroundWaterStageData,
                             ByVal MyU As Integer,
                             ByRef MySoils As Generic.List(Of MODsoils.Soil),
                             ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                             ByRef DS1 As MOD_DesignSection.DesignSection,
                             ByRef GammaBearing As Double,
                             ByRef GammaShaft As Double,
                             ByRef QDES As Double,
                             ByRef UseCustomLineMode As Boolean,
                             ByRef UseSlopeCodeB As Boolean,
                             ByRef HA As Helical_Analysis_Settings,
                             ByRef HRES As HelicalPileResults,
                             Optional PREDUCTION As Double = 1) As Double

            Dim Expp As Double
            Dim PHI As Double
            Expp = Math.Exp(Math.PI * Math.Tan(PHI))

            SP.IncludeShaftFriction = HA.IncludeShaftFriction

            Dim ShaftAnglePlan, ShaftAnglePitch As Double
            Dim Xtipplate, Ztipplate, ytipplate As Double
            ' Starts as GammaBearing and is replaced only on the AASHTO path.
            Dim Bearing_Capacity_Factor As Double = GammaBearing

            QDES = 0


            Dim Beta As Double = Math.Tan(SP.Angle * Math.PI / 180)
            ShaftAnglePitch = SP.Angle * Math.PI / 180
            ShaftAnglePlan = SP.AnglePlan * Math.PI / 180

            'POSITION OF TIP PLATE
            Xtipplate = SP.X - (SP.Lfix + SP.Lfree) * Math.Cos(ShaftAnglePitch) * Math.Cos(ShaftAnglePlan)
            ' Together with the X line above, this steps Lfix + Lfree back from the head along the
            ' axis set by the pitch and plan angles. At 90° pitch and length 10, the tip is the
            ' head moved 10 down in Z with X and Y unchanged.
            Ztipplate = SP.Z - (SP.Lfix + SP.Lfree) * Math.Sin(ShaftAnglePitch)
            ytipplate = SP.Y - (SP.Lfix + SP.Lfree) * Math.Cos(ShaftAnglePitch) * Math.Sin(ShaftAnglePlan)

            HRES.MyTipPlate.X = Xtipplate
            HRES.MyTipPlate.Z = Ztipplate
            HRES.MyTipPlate.Y = ytipplate

            ' A belled caisson takes the larger of the bell area πD²/4 and the bearing area of the
            ' last SP.Li section. Otherwise that last section alone sets area and diameter, with
            ' the plugged state passed to getAbearing.
            If SP.UseBelledCaisson Then
                HRES.MyTipPlate.Ah = Math.Max(Math.PI * SP.BelledDiam ^ 2 / 4, CDbl(NonHelicalSections(SP.Li(SP.Li.Count - 1).NonHelicalIndex).getAbearing(SP.PileTipIsPlugged) * (GeneralInfo.ConvDX) ^ 2))
                HRES.MyTipPlate.D = Math.Max(SP.BelledDiam * GeneralInfo.ConvLD, CDbl(NonHelicalSections(SP.Li(SP.Li.Count - 1).NonHelicalIndex).getDside))
            Else
                If (SP.PileInstallMethod = PilePourMethod.cast_in_place_under_casing And SP.PileTipIsPlugged) Then
                    HRES.MyTipPlate.Ah = NonHelicalSections(SP.Li(SP.Li.Count - 1).NonHelicalIndex).getAbearing(SP.PileTipIsPlugged) * (GeneralInfo.ConvDX) ^ 2
                Else
                    HRES.MyTipPlate.Ah = NonHelicalSections(SP.Li(SP.Li.Count - 1).NonHelicalIndex).getAbearing(SP.PileTipIsPlugged) * (GeneralInfo.ConvDX) ^ 2
                End If
                HRES.MyTipPlate.D = NonHelicalSections(SP.Li(SP.Li.Count - 1).NonHelicalIndex).getDside
            End If

            ' The tip geometry is mirrored onto the pile, so later readers of SP.MyTipPlate see
            ' the same values; the object is created on first use.
            If SP.MyTipPlate Is Nothing Then SP.MyTipPlate = New HelicPlatePositioned
            SP.MyTipPlate.D = HRES.MyTipPlate.D
            SP.MyTipPlate.Ah = HRES.MyTipPlate.Ah
            SP.MyTipPlate.X = HRES.MyTipPlate.X
            SP.MyTipPlate.Z = HRES.MyTipPlate.Z
            SP.MyTipPlate.Y = HRES.MyTipPlate.Y
            ' Pitch 0 treats the tip as a flat plate.
            HRES.MyTipPlate.Pitch = 0

            Dim PlateAngle As Double

            'CAPACITIES TIP PLATE 
            If HA.IncludeTipResistance Then

                HRES.MyTipPlate.CAPGEOULT(MyN) = CalculatePlateCapGEO_ULT(HRES.MyTipPlate, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, PlateAngle, HRES.MyTipPlate.MyXML(MyN), "TIP", HA, SP, False, 1, P3)

                'APPLICA IL FATTORE DI SICUEREZZA PER AASHTO
                If tempUserCode.HasAASHTOdefs And tempUserCode.S(0).RiskBasedMethodForPileCapacity = 0 Then
                    Dim PileType As Integer = DS1.Return_SoilCodePileType(MyN, DS1, SP.PileInstallMethod)
                    'SIC PER ESPLICITA LA DIVISIONE
                    Bearing_Capacity_Factor = 1 / (tempUserCode.PileR_AASHTO(PileType).Return_TipResist(HRES.MyTipPlate.MySL(MyN).SoilType, PileType))
                    HRES.MyTipPlate.MyXML(MyN).Add_SimpleEqual("AASHTO Safety factor on bearing " & GREEK_GAMMA, "bearing", Math.Round(Bearing_Capacity_Factor, 3), " soil " & HRES.MyTipPlate.MySL(MyN).Name)
                End If

                ' The design value is set here for the report and recomputed at the end, after the
                ' M, disturbance and PREDUCTION factors have been applied to the ultimate value.
                HRES.MyTipPlate.CAPGEO(MyN) = HRES.MyTipPlate.CAPGEOULT(MyN) / Bearing_Capacity_Factor
                HRES.MyTipPlate.MyXML(MyN).Add_TwoParameterFractionExtended("Qtip", "Comp.DES", "Q", "Comp.ULT", "", GREEK_GAMMA, "Bearing", "", Math.Round(HRES.MyTipPlate.CAPGEO(MyN), Project3D.GeneralInfo.RoundF), GeneralInfo.UnitF, Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN), Project3D.GeneralInfo.RoundF), 0, 0, Math.Round(Bearing_Capacity_Factor, 3))
            Else
                ' Without tip resistance both compression values are zero, and the final recompute
                ' is skipped, so the design value stays 0.
                HRES.MyTipPlate.CAPGEO(MyN) = 0
                HRES.MyTipPlate.CAPGEOULT(MyN) = 0
            End If


            'apply user specified tip response
            If HA.ConsiderCustomTipResponse Then
                ' A custom tip response takes precedence over installation disturbance, so the two
                ' are never both applied. M and MT both come from mTipBaseResistance, so
                ' compression and tension scale alike, and nothing changes when M is 1.
                Dim M As Double = 1
                Dim MT As Double = 1
                M = HA.mTipBaseResistance
                MT = HA.mTipBaseResistance
                If M <> 1 Then
                    HRES.MyTipPlate.MyXML(MyN).Add_SimpleText("User adjustment factors for tip response:")
                    HRES.MyTipPlate.MyXML(MyN).Add_SimpleEqual("M", "D.Comp", Math.Round(M, 3), " user factor for compression")
                    Dim t As Double = HRES.MyTipPlate.CAPGEOULT(MyN)
                    Dim tt As Double = HRES.MyTipPlate.CAPGEOULT_TENS(MyN)
                    HRES.MyTipPlate.CAPGEOULT(MyN) *= M
                    HRES.MyTipPlate.CAPGEOULT_TENS(MyN) *= MT
                    HRES.MyTipPlate.MyXML(MyN).Add_TwoParameterMultiply("Qtip", "Comp.ULT", Math.Round(t, Project3D.GeneralInfo.RoundF), "", "M", "D.Comp", Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                End If

            ElseIf HA.ConsiderDisturbanceEffects Then
                If PlateInstallationDisturb IsNot Nothing Then
                    Dim M As Double = 1
                    Dim Mtens As Double = 1
                    ' Compression and tension factors are read separately from entry 0 of
                    ' PlateInstallationDisturb. Nothing is applied when the compression factor is
                    ' 1.
                    M = PlateInstallationDisturb.Return_Installation_Distrurbance(0)
                    Mtens = PlateInstallationDisturb.Return_Installation_Distrurbance_Tension(0)
                    If M <> 1 Then
                        HRES.MyTipPlate.MyXML(MyN).Add_SimpleText("Installation effects considered:")
                        HRES.MyTipPlate.MyXML(MyN).Add_SimpleEqual("M", "D.Comp", Math.Round(M, 3), " disturbance factor for compression")
                        HRES.MyTipPlate.MyXML(MyN).Add_SimpleEqual("M", "D.Tension", Math.Round(Mtens, 3), " disturbance factor for tension")
                        Dim t As Double = HRES.MyTipPlate.CAPGEOULT(MyN)
                        Dim tt As Double = HRES.MyTipPlate.CAPGEOULT_TENS(MyN)
                        HRES.MyTipPlate.CAPGEOULT(MyN) *= M
                        HRES.MyTipPlate.CAPGEOULT_TENS(MyN) *= Mtens
                        HRES.MyTipPlate.MyXML(MyN).Add_TwoParameterMultiply("Qtip", "Comp.ULT", Math.Round(t, Project3D.GeneralInfo.RoundF), "", "M", "D.Comp", Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                    End If
                End If
            End If

            ' The reduction scales both the compression and tension ultimate values. The report
            ' line is written first, so it computes the reduced value inline.
            If PREDUCTION <> 1 Then
                HRES.MyTipPlate.MyXML(MyN).Add_SimpleEqual("Reduction on bearing resistance applied " & GREEK_PHI, "bearing", Math.Round(PREDUCTION, 3), " (possibly group effects)")

                HRES.MyTipPlate.MyXML(MyN).Add_TwoParameterMultiply("Qtip", "Comp.ult", GREEK_PHI, "bearing", "Qtip", "Comp.ult", Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN) * PREDUCTION, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)

                HRES.MyTipPlate.CAPGEOULT(MyN) *= PREDUCTION
                HRES.MyTipPlate.CAPGEOULT_TENS(MyN) *= PREDUCTION
            End If

            ' The design value is recomputed from the fully factored ultimate. For example, ULT
            ' 100, M 0.8, PREDUCTION 0.9 and a factor of 2 give 100 × 0.8 × 0.9 / 2 = 36.
            If HA.IncludeTipResistance Then HRES.MyTipPlate.CAPGEO(MyN) = HRES.MyTipPlate.CAPGEOULT(MyN) / Bearing_Capacity_Factor
            QDES = HRES.MyTipPlate.CAPGEO(MyN)

            Return QDES
        End Function

    End Class
End Module

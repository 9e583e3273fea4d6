' Works out the compressive design capacity of a pile tip, treated as a flat plate whose diameter
' comes from a stone column section, and picks how a plate's ultimate capacity is computed.
' SetTipPlate_StrengthsStoneC finds the tip position and builds the tip plate on both the results
' object and the pile. It then calls CalculatePlateCapGEO_ULT for the ultimate value, applies
' installation disturbance and a reduction factor, and divides by the bearing factor. Every step
' appends a line to the plate's report MyXML(MyN), so MyN must be a valid index into the plate's
' per-stage arrays.
Imports Microsoft.Office.Interop
Imports System.Windows.Forms.DataVisualization.Charting
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Returns the design tip capacity and also writes it to QDES. For example, an ultimate 200
        ''' with a disturbance factor 0.8 becomes 160, PREDUCTION 0.9 makes it 144, and BearingGamma
        ''' 2 gives a returned 72.
        ''' </summary>
        Public Function SetTipPlate_StrengthsStoneC(ByRef P3 As Project3D_Deep, ByVal MyN As Integer, ByRef ST As Stage, ByRef TB As Tieback, ByRef SP As Helical_Pile, ByRef MyB As Boring, ByRef GWT As GroundWaterStageData,
                ByVal MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS1 As DesignSection, ByRef GammaBearing As Double,
                ByRef GammaShaft As Double, ByRef QDES As Double, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean,
                ByRef HA As Helical_Analysis_Settings, ByRef HRES As HelicalPileResults, Optional PREDUCTION As Double = 1) As Double

            ' The pile carries this flag so that the capacity routines called below can read it
            ' from SP.
            SP.IncludeShaftFriction = HA.IncludeShaftFriction
            Dim BearingGamma As Double = GammaBearing
            Dim Xp, Yp, Zp As Double
            QDES = 0
            Dim i As Double
            ' Angle is in degrees from the horizontal: at 90 the tip lies straight below the head
            ' (Zp = Z - L), and at 0 all of the length L is horizontal.
            i = SP.Angle * Math.PI / 180.0
            Dim angle As Double = SP.AnglePlan * Math.PI / 180.0
            ' The full length Lfix + Lfree is projected, and the plan angle splits its horizontal
            ' part between X (cosine) and Y (sine).
            Xp = SP.X - (SP.Lfix + SP.Lfree) * Math.Cos(i) * Math.Cos(angle)
            Zp = SP.Z - (SP.Lfix + SP.Lfree) * Math.Sin(i)
            Yp = SP.Y - (SP.Lfix + SP.Lfree) * Math.Cos(i) * Math.Sin(angle)
            HRES.MyTipPlate.X = Xp
            HRES.MyTipPlate.Z = Zp
            HRES.MyTipPlate.Y = Yp
            ' The diameter comes from the section referenced by the last segment in Li, so Li must
            ' not be empty.
            HRES.MyTipPlate.D = Project3D.StoneColumnSections(SP.Li(SP.Li.Count - 1).NonHelicalIndex).D
            ' Ah is computed before D is converted by ConvLD, so the area stays in the section's
            ' own units while D is converted.
            HRES.MyTipPlate.Ah = System.Math.PI * (HRES.MyTipPlate.D ^ 2) / 4
            HRES.MyTipPlate.D *= DS1.ProjectInfo.ConvLD
            ' The plate object on the pile is created only when missing and then overwritten field
            ' by field, so an existing instance is reused.
            If SP.MyTipPlate Is Nothing Then SP.MyTipPlate = New HelicPlatePositioned
            SP.MyTipPlate.D = HRES.MyTipPlate.D
            SP.MyTipPlate.Ah = HRES.MyTipPlate.Ah
            SP.MyTipPlate.X = HRES.MyTipPlate.X
            SP.MyTipPlate.Z = HRES.MyTipPlate.Z
            SP.MyTipPlate.Y = HRES.MyTipPlate.Y
            ' A zero pitch marks the tip as a flat plate rather than a helix.
            HRES.MyTipPlate.Pitch = 0
            ' This install method is the value that Return_SoilCodePileType receives below when
            ' choosing the AASHTO category.
            SP.PileInstallMethod = 1
            Dim TipQT As Double = 0
            If HA.IncludeTipResistance = True Then

                Dim MyCategory As Integer
                ' TipQT is passed ByRef and may be set by the routine. The pile is passed both as
                ' SP and HP, with install effects off and OptSetPlateCap 1.
                HRES.MyTipPlate.CAPGEOULT(MyN) = Me.CalculatePlateCapGEO_ULT(HRES.MyTipPlate, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, TipQT, HRES.MyTipPlate.MyXML(MyN), "TIP", HA, SP, False, 1, P3)
                If tempUserCode.HasAASHTOdefs = True Then
                    MyCategory = DS1.Return_SoilCodePileType(MyN, DS1, SP.PileInstallMethod)
                    ' The AASHTO tip resistance factor for the plate's soil is inverted into a
                    ' divisor, so a factor of 0.5 gives BearingGamma 2.
                    BearingGamma = 1 / tempUserCode.PileR_AASHTO(MyCategory).Return_TipResist(HRES.MyTipPlate.MySL(MyN).SoilType, MyCategory)
                    HRES.MyTipPlate.MyXML(MyN). _
                        Add_SimpleEqual("AASHTO Safety factor on bearing " & GREEK_GAMMA, "bearing", _
                                        Math.Round(BearingGamma, 3), " soil " & HRES.MyTipPlate.MySL(MyN).Name)
                End If
                ' Design capacity is first set here. It is recomputed after the disturbance and
                ' reduction factors applied further down, so CAPGEO and the returned QDES
                ' include them.
                HRES.MyTipPlate.CAPGEO(MyN) = HRES.MyTipPlate.CAPGEOULT(MyN) / BearingGamma
                HRES.MyTipPlate.MyXML(MyN). _
                    Add_TwoParameterFractionExtended("Qtip", "Comp.DES", "Q", "Comp.ULT", "", GREEK_GAMMA, "Bearing", "", Math.Round(HRES.MyTipPlate.CAPGEO(MyN), Project3D.GeneralInfo.RoundF),
                                                     GeneralInfo().UnitF, Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN), Project3D.GeneralInfo.RoundF), 0, 0, Math.Round(BearingGamma, 3))
            Else
                ' With tip resistance excluded, both values are zero, so the later factors keep
                ' them zero and the function returns 0.
                HRES.MyTipPlate.CAPGEO(MyN) = 0
                HRES.MyTipPlate.CAPGEOULT(MyN) = 0
            End If

            If HA.ConsiderDisturbanceEffects = True AndAlso PlateInstallationDisturb IsNot Nothing Then
                Dim MySU_I As Double = 1
                Dim MySU_TENS_I As Double = 1
                ' Only the first entry (index 0) of the disturbance data is used for the tip.
                MySU_I = PlateInstallationDisturb.Return_Installation_Distrurbance(0)
                MySU_TENS_I = PlateInstallationDisturb.Return_Installation_Distrurbance_Tension(0)
                ' The factors are reported and applied only when the compression factor differs
                ' from 1. Inside this branch, the tension capacity is scaled too.
                If MySU_I <> 1 Then
                    HRES.MyTipPlate.MyXML(MyN).Add_SimpleText("Installation effects considered:")
                    HRES.MyTipPlate.MyXML(MyN). _
                       Add_SimpleEqual("M", "D.Comp", Math.Round(MySU_I, 3), " disturbance factor for compression")
                    HRES.MyTipPlate.MyXML(MyN).
                       Add_SimpleEqual("M", "D.Tension", Math.Round(MySU_TENS_I, 3), " disturbance factor for tension")

                    ' The pre-factor values are kept so that the report can show the before and
                    ' after figures.
                    Dim MyTEMP As Double = HRES.MyTipPlate.CAPGEOULT(MyN)
                    Dim MyTEMP2 As Double = HRES.MyTipPlate.CAPGEOULT_TENS(MyN)
                    HRES.MyTipPlate.CAPGEOULT(MyN) *= MySU_I
                    HRES.MyTipPlate.CAPGEOULT_TENS(MyN) *= MySU_TENS_I

                    HRES.MyTipPlate.MyXML(MyN). _
                         Add_TwoParameterMultiply("Qtip", "Comp.ULT", Math.Round(MyTEMP, Project3D.GeneralInfo.RoundF), "",
                                                     "M", "D.Comp", Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN), Project3D.GeneralInfo.RoundF),
                                                     Project3D.GeneralInfo.UnitF)
                End If
            End If

            ' PREDUCTION defaults to 1, so callers that omit it skip this step. The reported
            ' product is computed before the stored values are scaled.
            If PREDUCTION <> 1 Then 'Apply to ultimate bearing and tension
                HRES.MyTipPlate.MyXML(MyN). _
                 Add_SimpleEqual("Reduction on bearing resistance applied " & GREEK_PHI, "bearing", Math.Round(PREDUCTION, 3), " (possibly group effects)")
                HRES.MyTipPlate.MyXML(MyN). _
                    Add_TwoParameterMultiply("Qtip", "Comp.ult", GREEK_PHI, "bearing", "Qtip", "Comp.ult",
                                             Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN) * PREDUCTION, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                HRES.MyTipPlate.CAPGEOULT(MyN) *= PREDUCTION
                HRES.MyTipPlate.CAPGEOULT_TENS(MyN) *= PREDUCTION
            End If

            ' The design value is recomputed from the factored ultimate value, so it includes
            ' disturbance and reduction. When the tip is excluded, CAPGEO stays at the 0 set
            ' earlier.
            If HA.IncludeTipResistance = True Then HRES.MyTipPlate.CAPGEO(MyN) = HRES.MyTipPlate.CAPGEOULT(MyN) / BearingGamma
            QDES = HRES.MyTipPlate.CAPGEO(MyN)

            Return QDES
        End Function
        ''' <summary>
        ''' Returns the plate's ultimate compressive capacity BC. The method routine is chosen by
        ''' HA.BearingCapEquation, and QT and the report MyXL are filled along the way.
        ''' </summary>
        Function CalculatePlateCapGEO_ULT(ByRef P As HelicPlateResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef GWT As GroundWaterStageData,
                                          ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                                          ByRef DS1 As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef SP As Helical_Pile, ByRef QT As Double, ByRef MyXL As MyXML_Result, ByRef MyDES As String,
                                          ByRef HA As Helical_Analysis_Settings, ByRef HP As Helical_Pile, ByRef IncludeSuInstallEffects As Boolean, OptSetPlateCap As Integer, ByRef P3 As Project3D_Deep) As Double
            Dim BC As Double

            MyXL.Add_SimpleText("Plate bearing capacity calculations plate at El. " & Math.Round(P.Z, 3) & GeneralInfo().UnitL & " , and x= " & Math.Round(P.X, 3) & GeneralInfo().UnitL & ", stage: " & ST.Name)
            ' Every code except 2 and 7 runs the bearing capacity equations, including 3 and 9.
            ' That gives those two a BC which they then replace or pass on.
            If HA.BearingCapEquation <> 2 And HA.BearingCapEquation <> 7 Then
                MyXL.Add_SimpleText("Calculate plate bearing capacity with bearing capacity equations")
                BC = CalculatePlateCapGEO_ULT_BearingEquations(P, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, QT, MyXL, HA, IncludeSuInstallEffects, OptSetPlateCap, P3)
            ElseIf HA.BearingCapEquation = 2 Then 'calc with SPT
                MyXL.Add_SimpleText("Calculate plate bearing capacity with simplified SPT method")
                ' SPT and Texas cone both read the SPT record selected by DS1.SPTindex, plus the
                ' shared SPT_Analysis_Settings.
                BC = CalculatePlateCapGEO_ULT_SPT(P, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, P3.SPT_Records.Item(DS1.SPTindex), SPT_Analysis_Settings,
                                                  QT, MyXL, MyDES, HA, P3)
            ElseIf HA.BearingCapEquation = 7 Then 'calc Texas DOT
                MyXL.Add_SimpleText("Calculate plate bearing capacity with Texas DOT Cone method")
                BC = CalculatePlateCapGEO_ULT_TexasCone(P, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, P3.SPT_Records.Item(DS1.SPTindex), SPT_Analysis_Settings,
                                                        QT, MyXL, MyDES, HA, P3)
            End If
            If HA.BearingCapEquation = 9 Then
                ' The DCP result is used only when DCP_Index points at an existing record.
                ' Otherwise BC keeps the value from the bearing equations.
                If DS1.DCP_Index >= 0 AndAlso DS1.DCP_Index <= P3.DCP_Records.Count - 1 Then
                    BC = CalculatePlateCapGEO_ULT_DCP(P, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, P3.DCP_Records.Item(DS1.DCP_Index), SPT_Analysis_Settings,
                                                        QT, MyXL, MyDES, HA, P3)
                End If
            End If
            If HA.BearingCapEquation = 3 Then 'CPT methods
                ' The CPT routine receives the BC computed above as an input argument, and a copy of
                ' the plate's modulus, since it overwrites P.Esoil before scaling G by the two.
                BC = CalculatePlateCapGEO_ULT_CPT(P, MyN, ST, GWT, MyB, MySoils, tempUserCode, DS1, UseCustomLineMode, SP, P3.CPTlogs.Item(DS1.CPTindex),
                                                   QT, MyXL, MyDES, BC, QT, (P.Esoil(MyN)), HP, HA, P3)
            End If
            ' The uplift limit works on the plate P alone. BC is not passed to it, so the returned
            ' value is never changed by this step.
            If HA.UseMaximumUpliftQultAsPercentageOfSVE = True Then
                LimitTensionToPercentOfVerticalEffectiveStress(P, MyN, HA, MyXL)
            End If
            Return BC
        End Function

    End Class
End Module

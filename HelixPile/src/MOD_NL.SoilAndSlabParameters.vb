Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Solvers
Partial Module MOD_NL

    ''' <summary>
    ''' Returns the strength record for one soil layer: a Resistance line when SoilType is not 1,
    ''' otherwise a Clay line. Clay coefficients are written as stored unless UseTempCode0 is set
    ''' and the soil has UseInVariation; in that case friction angles, Ka, Kp and Su are reduced by
    ''' tempCODE0's factors. Su may be replaced by a value sampled from a Su profile at the layer's
    ''' mid elevation. ST0 and MyWi only contribute the wall-adhesion increase to Su.
    ''' </summary>
    Function PAR_ADD_SOILstrength(ByRef SL As MODsoils.Soil,
                                  MyU As Integer,
                                  tempCODE0 As MOD_SoilCodes.SoilCodeCase, UseTempCode0 As Boolean,
                                  ByRef MyI As MODprojectInfo.ProjectInformation, ByRef ST0 As MOD_StageClass.Stage, ByRef MyWi As MOD_WallResults.WallInstance,
                                  ByRef MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection,
                                  ByRef iLayer As Integer, ByRef SUPROFS As List(Of MOD_SuProfile.SuProfile)) As String
        Dim tempstring As String = ""
        Dim iUnd As Integer = -1
        ' Stress divisor: stays 1000 for MyU 0 and 1 and becomes the project's ConvC for MyU 2 or
        ' more. It is applied to c and Su only.
        Dim ConvDSE As Double = 1000
        Dim SelectedUndrained As Boolean = False
        'stages only used to access .FS and .UseGlobal codes in master stage selected
        If MyU >= 2 Then ConvDSE = MyI.ConvC
        If SL.SoilType <> 1 Then '--Non-Clay mat properties
            ' With UseParatieResistance the record carries zeros for KaP and KpP, which the
            ' written comment line states makes the solver compute Ka and Kp itself.
            If Not SL.UseParatieResistance Then
                tempstring = tempstring & "*Set User Specified Default KaP, KpP for non-clay layers" & vbCrLf
                ' Fields are cohesion in output units, friction angle, then KaP and KpP rounded to
                ' 3 places.
                tempstring = tempstring & "Resistance " & SL.c / ConvDSE & " " & SL.FR & " " & Math.Round(SL.KaP, 3) & " " & Math.Round(SL.KpP, 3) & vbCrLf
            Else
                tempstring = tempstring & "*Non-clay KaP & KpP set to zero designates that both Ka & Kp are calculated within Paratie" & vbCrLf
                tempstring = tempstring & "Resistance " & SL.c / ConvDSE & " " & SL.FR & " " & 0 & " " & 0 & vbCrLf
            End If
        Else
            ' iUnd is the undrained flag written as the first Clay value: 1 when IsUndrained is
            ' set, otherwise 0.
            If SL.IsUndrained Then SelectedUndrained = SL.IsUndrained
            If SelectedUndrained Then iUnd = 1 Else iUnd = 0
            Dim FregD As String, FredStrings As String
            Dim RFRadjusted As Double
            Dim FrPeakD As Double
            Dim RFRcvAdjusted As Double
            Dim FrCVD As Double
            Dim KaCVD As Double
            Dim KpCVD As Double
            Dim KaPD As Double
            Dim KpPD As Double
            Dim CurCu As Double
            Dim CurKwu As Double
            Dim CurEu As Double
            ' Unfactored path, taken when no temporary code is used or when this soil is excluded
            ' from variation.
            If Not UseTempCode0 Or Not SL.UseInVariation Then
                CurEu = SL.Eu
                CurKwu = SL.Kwu
                ' Soft clay (SimpleClayType 0) drops Kwu and falls back to E when Eu is zero.
                ' Stiff clay (1) drops Eu. Any type left with both values zero then uses E as Eu;
                ' for example, stiff clay with Eu 5000 and Kwu 0 ends with Eu = E.
                If SL.SimpleClayType = 0 Then 'soft clay
                    CurKwu = 0
                    If CurEu = 0 Then CurEu = SL.E
                End If
                If SL.SimpleClayType = 1 Then 'stiff clay
                    CurEu = 0
                End If
                If CurEu = 0 And CurKwu = 0 Then CurEu = SL.E
                tempstring = tempstring & "*Set User Specified Default KaP, KpP for clay type soil" & vbCrLf
                tempstring = tempstring & "* Base parameters: UND=1 FRcv= " & Math.Round(SL.FRcv, 3) & ", KaCV= " & Math.Round(SL.KaCV, 3) & ", KpCV= " & Math.Round(SL.KpCV, 3) & ", FRpeak= " & Math.Round(SL.FRpeak, 3) & ", KaP= " & Math.Round(SL.KaP, 3) & ", KpP= " & Math.Round(SL.KpP, 3) & "Su= " & Math.Round(SL.Su / ConvDSE, 3) & vbCrLf
                CurCu = SL.Su
                ' The profile lookup runs only when the design section has Su profile tags and
                ' profiles exist. A Nothing result keeps SL.Su.
                If DS.SuProfileTags.Count > 0 AndAlso SUPROFS.Count > 0 Then
                    ' The sampling elevation is the midpoint of this layer's EL and the next
                    ' layer's EL, so 100 and 90 give 95. For the last layer, or when the boring
                    ' has exactly two layers, it is EL minus MyWLD (5, or 1 when UnitSystem is
                    ' above 1), and in that case iLayer + 1 is never indexed.
                    Dim MyWLD As Double = 5
                    If DS.ProjectInfo.UnitSystem > 1 Then MyWLD = 1
                    Dim iLastLayer As Integer = MyB.MyLayers.Count - 1
                    Dim CurEL As Double
                    If iLayer = iLastLayer Or iLastLayer = 1 Then
                        CurEL = MyB.MyLayers(iLayer).EL - MyWLD
                    Else
                        CurEL = 0.5 * (MyB.MyLayers(iLayer).EL + MyB.MyLayers(iLayer + 1).EL)
                    End If
                    Dim MySUPOINT As MOD_SuProfile.SuProfilePoint = ModMain.ReturnSuProfilePointAtEL(SL, MyB.MyLayers(iLayer).LayerIndx, MyB, DS, CurEL, SUPROFS)
                    If MySUPOINT IsNot Nothing Then
                        CurCu = MySUPOINT.Su
                    End If
                End If
                ' Either wall-friction option scales Su by sqrt(1 + adhesion%/100), so
                ' adhesionPerSu 50 gives 1.225. The factor is applied after any profile lookup.
                If ST0.UseWallKaC Or ST0.UseWallKpC Then
                    Dim fToApply As Double = Math.Sqrt(1 + MyWi.adhesionPerSu / 100)
                    CurCu = CurCu * fToApply
                    tempstring = tempstring & "* Su adjusted for vertical adhesion by f= SQRT(1+ adhesion percent/100)= " & Math.Round(fToApply, 3) & vbCrLf
                End If
                tempstring = tempstring & "Clay " & iUnd & " " & SL.FRcv & " " & Math.Round(SL.KaCV, 3) & " " & Math.Round(SL.KpCV, 3) & " " & SL.FRpeak & " " & Math.Round(SL.KaP, 3) & " " & Math.Round(SL.KpP, 3) & " " & Math.Round(CurCu / ConvDSE, 3) & " " & CurEu & " " & Math.Round(CurKwu, 3) & vbCrLf
            Else
                ' Factored path: strength is reduced by the stage code, and the record comments
                ' note that Ka and Kp then stay fixed for later stages.
                Dim KaCV As Double
                Dim KpCV As Double
                Dim KaP As Double
                Dim KpP As Double
                Dim Cu As Double
                Dim Fres As Double = 1
                Dim Fearthres As Double = 1
                Dim Fdriveearth As Double = 1
                Dim RFRbase As Double
                Dim FRadjusted As Double
                Dim FS_Fr As Double
                Dim Fsu As Double
                Dim Fgstab As Double
                Dim Fgdstab As Double
                FS_Fr = tempCODE0.F_Fr
                Fsu = tempCODE0.F_Su
                Fgdstab = tempCODE0.F_gDSTAB
                Fgstab = tempCODE0.F_gSTAB
                RFRbase = SL.FRpeak * Math.PI / 180
                Cu = SL.Su
                If DS.SuProfileTags.Count > 0 AndAlso SUPROFS.Count > 0 Then
                    Dim MyWLD As Double = 5
                    If DS.ProjectInfo.UnitSystem > 1 Then MyWLD = 1
                    Dim iLastLayer As Integer = MyB.MyLayers.Count - 1
                    Dim CurEL As Double
                    If iLayer = iLastLayer Or iLastLayer = 1 Then
                        CurEL = MyB.MyLayers(iLayer).EL - MyWLD
                    Else
                        CurEL = 0.5 * (MyB.MyLayers(iLayer).EL + MyB.MyLayers(iLayer + 1).EL)
                    End If
                    Dim MySUPOINT As MOD_SuProfile.SuProfilePoint = ModMain.ReturnSuProfilePointAtEL(SL, MyB.MyLayers(iLayer).LayerIndx, MyB, DS, CurEL, SUPROFS)
                    If MySUPOINT IsNot Nothing Then
                        Cu = MySUPOINT.Su
                    End If
                End If
                ' Su is divided by F_Su and converted to output units in one step, so the adhesion
                ' factor later applies to the converted value.
                Cu = Cu / Fsu / ConvDSE
                ' Reduced angle = atan(tan(FRpeak)/FS_Fr), rounded to 3 places in degrees.
                ' Example: FRpeak 30 and FS_Fr 1.25 give tan 30 = 0.5774, divided by 1.25 =
                ' 0.4619, atan = 24.79 deg.
                FRadjusted = Math.Round(Math.Atan(Math.Tan(RFRbase) / FS_Fr) * 180 / Math.PI, 3)

                Fsu = tempCODE0.F_Su
                Fdriveearth = tempCODE0.F_DriveEarth
                Fearthres = tempCODE0.F_RES
                Fres = tempCODE0.F_RES
                ' With a global multiplier the results are scaled afterwards, so Fres and
                ' Fdriveearth revert to 1; Kp is then not divided and Ka not multiplied here.
                If tempCODE0.UseGlobalMultiplierInParatie Then
                    Fres = 1
                    Fdriveearth = 1
                End If
                ' Fearthres is always the reciprocal of F_RES, whichever branch ran above, and it
                ' is only printed.
                Fearthres = 1 / tempCODE0.F_RES

                FredStrings = "* Strength reduction code applied from default stage for Kp and Ka for this soil type. FS_Su = " & Math.Round(Fsu, 3) & vbCrLf
                FredStrings = FredStrings & "* Because Kp, Ka cannot be modified in future stages. FrCalc = ATAN(tan(FR)/FS)= ATAN[tan(FR)/" & Math.Round(FS_Fr, 3) & "]" & vbCrLf
                FredStrings = FredStrings & "* FS_FR = " & FS_Fr & ", FS_Su'= " & Fsu & vbCrLf
                FredStrings = FredStrings & "* Base Earth actions: Unfavorable FS_DriveEarth= " & Math.Round(tempCODE0.F_DriveEarth, 3) & ", Earth resistance Fearth.res= " & Math.Round(tempCODE0.F_RES, 3) & vbCrLf
                FredStrings = FredStrings & "* Base parameters: " &
                             "FRcv= " & Math.Round(SL.FRcv, 3) &
                             ", KaCV= " & Math.Round(SL.KaCV, 3) &
                             ", KpCV= " & Math.Round(SL.KpCV, 3) &
                             ", FRpeak= " & Math.Round(SL.FRpeak, 3) &
                             ", KaP= " & Math.Round(SL.KaP, 3) &
                             ", KpP= " & Math.Round(SL.KpP, 3) &
                             "Su= " & Math.Round(SL.Su / ConvDSE, 3) & vbCrLf
                FredStrings = FredStrings & "" &
                                  "* Favorable Action Fgstab= " & Math.Round(Fgstab, 3) &
                                  ", Unfavorable Action FgDstab= " & Math.Round(Fgdstab, 3) & vbCrLf
                If tempCODE0.UseGlobalMultiplierInParatie Then
                    FredStrings = FredStrings & "*IMPORTANT: Strength adjustments FS_DriveEarth and FS_Resist not applied here because global results are multiplied at end by FS_DriveEarth" & vbCrLf
                    FredStrings = FredStrings & "* IMPORTANT: Used Unfavorable FS_DriveEarth= " & Math.Round(Fdriveearth, 3) & ", Earth resistance Fearth.res= " & Math.Round(Fearthres, 3) & vbCrLf
                End If
                RFRadjusted = FRadjusted * Math.PI / 180 'radians
                FrPeakD = Math.Round(SL.FRpeak, 3)
                ' The Rankine path keeps the user's KpP and scales it by Kp at the reduced angle
                ' over Kp at the base angle. In the 24.79 vs 30 deg example Kp goes from 3.0 to
                ' 2.444, a ratio of 0.8147, so KpP 3.2 with Fres 1 becomes 2.607.
                If Not ModMain.Auto_SoilKP_Caquot Then
                    'typical full kp
                    KpPD = Math.Round((1 + Math.Sin(RFRadjusted)) / (1 - Math.Sin(RFRadjusted)) / ((1 + Math.Sin(RFRbase)) / (1 - Math.Sin(RFRbase))), 4)
                    KpP = SL.KpP * KpPD
                    KpP = KpP * (1 / Fres)
                    FregD = "*Calculate KpPcalc= (1/ Fres) x KpP x New Rankine Kp(" & FRadjusted & " deg) / Base Rankine Kp(" & FrPeakD & " deg) = " & Math.Round(KpP, 3) & vbCrLf
                Else
                    'butee typical full kp
                    Dim KpD1 As Double = 0
                    Dim KpD2 As Double = 0
                    Dim RodouxQ As Boolean = True
                    Dim RodouxP As Boolean = True
                    ' The table path ignores SL.KpP and takes Kp directly from Kp_ButteeTable at
                    ' the reduced angle, passing zeros and True flags as its other inputs. Only
                    ' Fres is applied afterwards.
                    KpPD = MODsoils.Kp_ButteeTable(KpD1, KpD2, RFRadjusted, RodouxQ, RodouxP)
                    KpP = KpPD
                    KpP = KpP * (1 / Fres)
                    FregD = "*AutoCalculate KpPcalc= (1 / Fres) x KpP Caquot (" & FRadjusted & " deg) = " & Math.Round(KpP, 3) & vbCrLf
                End If
                KpP = Math.Round(KpP, 4)
                ' The active coefficient is always scaled by the Rankine Ka ratio, whichever
                ' passive method was used, then multiplied by Fdriveearth. In the 24.79/30 deg
                ' example Ka goes from 0.3333 to 0.4091, a ratio of 1.227.
                KaPD = (1 - Math.Sin(RFRadjusted)) / (1 + Math.Sin(RFRadjusted)) / ((1 - Math.Sin(RFRbase)) / (1 + Math.Sin(RFRbase)))
                KaP = SL.KaP * KaPD * Fdriveearth
                KaP = Math.Round(KaP, 4)
                FregD = FregD & "*Calculate KaPcalc=  FS_DriveEarth x KaP x New Rankine Ka(" & FRadjusted & " deg) / Base Rankine Ka(" & FrPeakD & " deg) = " & Math.Round(KaP, 3) & vbCrLf
                'typical short ka, kp
                RFRbase = SL.FRcv * Math.PI / 180
                ' The constant-volume angle is reduced with the same FS_Fr, and the rounded
                ' degrees are converted back to radians for the ratios.
                FrCVD = Math.Round(Math.Atan(Math.Tan(SL.FRcv * Math.PI / 180) / FS_Fr) * 180 / Math.PI, 3)
                RFRcvAdjusted = FrCVD * Math.PI / 180
                If Not ModMain.Auto_SoilKP_Caquot Then
                    'typical full kp
                    KpCVD = (1 + Math.Sin(RFRcvAdjusted)) / (1 - Math.Sin(RFRcvAdjusted)) / ((1 + Math.Sin(RFRbase)) / (1 - Math.Sin(RFRbase)))
                    KpCV = SL.KpCV * Math.Round(KpCVD, 4)
                    KpCV = KpCV * (1 / Fres)
                    FregD = FregD & "*Calculate KpCVcalc= (1/ Fres) x KpCV x New Rankine Kp(" & FrCVD & " deg) / Base Rankine Kp(" & SL.FRcv & " deg) = " & Math.Round(KpCV, 3) & vbCrLf
                Else
                    Dim dumD1 As Double = 0
                    Dim dumD2 As Double = 0
                    Dim RodouxP2 As Boolean = True
                    Dim RodouxQ2 As Boolean = True
                    KpCVD = MODsoils.Kp_ButteeTable(dumD1, dumD2, RFRcvAdjusted, RodouxQ2, RodouxP2)
                    'typical kp
                    KpCV = KpCVD
                    KpCV = KpCV * (1 / Fres)
                    FregD = FregD & "*AutoCalculate KpCVcalc= (1 / Fres) x KpCV Caquot (" & RFRcvAdjusted & " = " & Math.Round(KpCV, 3) & vbCrLf
                End If
                KpCV = Math.Round(KpCV, 4)
                'typical kp
                KaCVD = (1 - Math.Sin(RFRcvAdjusted)) / (1 + Math.Sin(RFRcvAdjusted)) / ((1 - Math.Sin(RFRbase)) / (1 + Math.Sin(RFRbase)))
                KaCV = SL.KaCV * KaCVD * Fdriveearth
                KaCV = Math.Round(KaCV, 4)
                FregD = FregD & "*Calculate KaCVcalc= FS_DriveEarth x KaCV x New Rankine Ka(" & FrCVD & " deg) / Base Rankine Ka(" & SL.FRcv & " deg) = " & Math.Round(KaCV, 3) & vbCrLf
                ' Reduction notes come before the calculation traces, so the record reads factors
                ' first, then derived coefficients.
                tempstring = tempstring & FredStrings
                tempstring = tempstring & FregD

                ' Same stiffness selection as the unfactored branch; no partial factor touches Eu
                ' or Kwu.
                CurEu = SL.Eu
                CurKwu = SL.Kwu

                If SL.SimpleClayType = 0 Then 'soft clay
                    CurKwu = 0
                    If CurEu = 0 Then CurEu = SL.E
                End If
                If SL.SimpleClayType = 1 Then 'stiff clay
                    CurEu = 0
                End If
                If CurEu = 0 And CurKwu = 0 Then CurEu = SL.E
                tempstring = tempstring & "*Clay UND=1  FrCV  KaCV  KpCV   FRpeak KaPeak KpPeak  SU   EU   Kwu" & vbCrLf
                If ST0.UseWallKaC Or ST0.UseWallKpC Then
                    Dim fToApply As Double = Math.Sqrt(1 + MyWi.adhesionPerSu / 100)
                    Cu = Cu * fToApply
                    tempstring = tempstring & "* Su adjusted for vertical adhesion by f= SQRT(1+ adhesion percent/100)= " & Math.Round(fToApply, 3) & vbCrLf
                End If
                ' Reduced angles and factored coefficients take the place of the stored values in
                ' the same field order. Cu is already in output units, so it is only rounded here.
                tempstring = tempstring & "Clay " & iUnd & " " & Math.Round(FrCVD, 3) & " " & Math.Round(KaCV, 4) & " " & Math.Round(KpCV, 4) & " " & FRadjusted & " " & Math.Round(KaP, 4) & " " & Math.Round(KpP, 4) & " " & Math.Round(Cu, 4) & " " & Math.Round(CurEu, 4) & " " & Math.Round(CurKwu, 4) & vbCrLf
            End If
        End If
        Return tempstring
    End Function
    ''' <summary>
    ''' Returns the elastic record chosen by SpringType. Types 0 and 4 give Young with E and the
    ''' unload-reload modulus E×rEur; types 1 and 3 give Moduli with the stress-dependent
    ''' parameters; type 2 gives Winkler with f and f×rkur.
    ''' </summary>
    Function PAR_ADD_SOILelastic(ByRef SL As MODsoils.Soil) As String
        Dim tempstring As String = ""
        Select Case SL.SpringType
            Case 0
                tempstring = "Young " & SL.E & " " & SL.E * SL.rEur
            Case 1, 3
                tempstring = "Moduli " & SL.E & " " & SL.rEur & " " & SL.Coefv & " " & SL.Coefh & " " & SL.Pref & " " & SL.m
            Case 2
                tempstring = tempstring & "Winkler " & SL.f & " " & SL.f * SL.rkur
            Case 4
                tempstring = "Young " & SL.E & " " & SL.E * SL.rEur
        End Select
        ' Any other SpringType leaves the function result unassigned, so the function returns
        ' Nothing rather than an empty string.
        If tempstring <> "" Then tempstring = tempstring & vbCrLf : PAR_ADD_SOILelastic = tempstring
    End Function
    ''' <summary>
    ''' Writes two material records, nW_STEEL and nW_CONC. Each holds the wall's modulus multiplied
    ''' by a unit factor: 1000 by default and for MyU 2, 144 for MyU 1, and the project's ConvE
    ''' above 2.
    ''' </summary>
    Function PAR_ADD_MAT(ByRef MyW As MOD_Walls.Wall, ByRef MyI As MODprojectInfo.ProjectInformation,
                         ByRef nW As String, MyU As Integer) As String
        Dim tempstring As String = ""
        Dim ConvDSE As Double = 1000
        If MyU = 1 Then ConvDSE = 144
        If MyU > 2 Then ConvDSE = MyI.ConvE
        tempstring = "mate " & nW & "_STEEL " & MyW.Esteel * ConvDSE & vbCrLf
        tempstring = tempstring & "mate " & nW & "_CONC " & MyW.Econc * ConvDSE & vbCrLf
        Return tempstring
    End Function

    ''' <summary>
    ''' Builds the slab record for one support: EA and EI per unit spacing relative to Estandard,
    ''' plus a dead load per unit length. When comments are enabled, CalcString1 is reset to the new
    ''' trace and returned by reference, and tempSpace1 is the indent prefix. MyN selects the
    ''' live-load entry shown in the trace.
    ''' </summary>
    Function PAR_GEN_SLAB(ByRef ename As String, ByRef SP As MOD_Supports.Support, ByRef SL As MOD_ConcreteSections.ConcreteSection, MyN As Integer,
                          IgnoreInertia As Boolean, mat As String, Estandard As Double, MyU As Integer,
                          ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef DS As MOD_DesignSection.DesignSection,
                          ByRef MySoils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep) As String
        'SP refers to insertion/instance of solid slab, not sectionlayer instance
        Dim AreaConv As Double = 144
        ' The inertia divisor is the square of the area divisor in each branch: 144² by default,
        ' 10000² for MyU 2, and (1/ConvDX²)² above 2, where dividing by it multiplies by ConvDX⁴.
        Dim InertiaConv As Double = 144 * 144
        If MyU = 2 Then AreaConv = 10000 : InertiaConv = 100000000
        If MyU > 2 Then AreaConv = 1 / (MyI.ConvDX ^ 2) : InertiaConv = 1 / (MyI.ConvDX ^ 4)
        Dim Winelastic As Double
        ' Properties are per unit support spacing and transformed to the standard modulus.
        ' Example: A 100, AreaConv 1, S 4 and E/Estandard 0.5 give 12.5 before the stiffness
        ' adjustment.
        Dim EIperm As Double = (SL.Ixx / InertiaConv / SP.S) * (SL.E / Estandard)
        Dim EAperm As Double = (SL.A / AreaConv / SP.S) * (SL.E / Estandard)
        ' Only EI is reduced by the moment-connection percentage. Only EA is scaled by
        ' StiffAdjustPercent, and only when AdjustStiffness is set.
        EIperm = EIperm * (SP.MomentEffective / 100)
        Dim WinAdjust As Double = SP.StiffAdjustPercent / 100
        If Not SP.AdjustStiffness Then WinAdjust = 1
        EAperm = EAperm * WinAdjust

        If Not OptionIgnoreParatieCommentsB Then
            CalcString1 = tempSpace1 & "*Support at Elevation " & SP.Z & " " & MyI.UnitL & " is a slab with slab section " & SL.Name & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "*Calculate Slab Equivalent Area/Unit L: Area/L= " _
                & "User adjustment x (Area/ConvA) /  Spacing x [Eslab / Estandard]  " & vbCrLf
            CalcString1 = CalcString1 & tempSpace1 & "*Area/L= " & Math.Round(WinAdjust, 3) & " x (" &
                Math.Round(SL.A, 4) & MyI.UnitA & "/" & AreaConv & MyI.UnitA & ")/" & MyI.UnitL & "2)" _
                & " /" & SP.S & " " & MyI.UnitL & " x (" &
                SL.E & " " & MyI.UnitE & "/" & Estandard & MyI.UnitE & ") = " _
                & Math.Round(EAperm, 6) & " " & MyI.UnitL & "^2/" & MyI.UnitL & vbCrLf
        End If

        ' The dead load starts as the section's W per unit width. It is zeroed for pinned slabs,
        ' where MomentEffective is 0.
        Winelastic = SL.W
        If IgnoreInertia Then
            EIperm = 0
            If Not OptionIgnoreParatieCommentsB Then CalcString1 = CalcString1 & tempSpace1 & "* User has selected to ignore slab stiffness" & vbCrLf
        Else
            If Not OptionIgnoreParatieCommentsB Then CalcString1 = CalcString1 & tempSpace1 & "* Slab stiffness/Unit Length = Ixx/L x " _
                & " Moment Connection Effective%= (" & SL.Ixx & MyI.UnitI & "/" & InertiaConv & MyI.UnitI & ")/" & SP.S & " " & MyI.UnitL & " x (" &
            SL.E & " " & MyI.UnitE & "/" & Estandard & MyI.UnitE & ")" &
            " x (" & SP.MomentEffective & "/100) =" & EIperm & MyI.UnitL & " " & MyI.UnitL & "^4/" & MyI.UnitL & vbCrLf
        End If
        If SP.MomentEffective = 0 Then Winelastic = 0
        ' The load is spread over the spacing as W × Bf × ConvDX / S; W 2, Bf 1, ConvDX 1 and S 4
        ' give 0.5.
        If Winelastic <> 0 Then Winelastic = Winelastic * SL.Bf * MyI.ConvDX / SP.S

        If Not OptionIgnoreParatieCommentsB Then
            CalcString1 = CalcString1 & tempSpace1 & "* Unfactored loads: Live= " &
                SP.wL(MyN) & ", Slab dead load wD1= " & Math.Round(SL.W, 3) & " on slab width: " & Math.Round(SL.Bf, 3) & MyI.UnitD & vbCrLf
            If Winelastic <> 0 Then
                CalcString1 = CalcString1 & tempSpace1 & "* Slab load adjusted to account for support spacing Wd = wD1 x " _
                    & " Slab width/Support Spacing  = " _
                    & Math.Round(SL.W, 3) & "x" & Math.Round(SL.Bf * MyI.ConvDX, 3) & MyI.UnitL & " /" & Math.Round(SP.S, 3) & MyI.UnitL & "= " & Math.Round(Winelastic, 5) & vbCrLf
            End If
            ' The trace shows live plus dead load, but only the dead load goes into the slab
            ' record.
            CalcString1 = CalcString1 & "* Total load= " & Math.Round(SP.wL(MyN) + Winelastic, 5) & ", here dead load is specified" & vbCrLf
            If SP.MomentEffective = 0 Then CalcString1 = CalcString1 & tempSpace1 & "* Pinned slab, load is defined as zero: " & vbCrLf
        End If
        Dim tNew As String

        ' For a moment-connected slab with a base spring method, EI is multiplied by the
        ' subgrade-reaction stiffness factor of the first index flagged as a plug; Exit For skips
        ' any later flags. The unbraced length is Lfree, capped at twice LuV when a custom
        ' unbraced length is used.
        If SP.MomentEffective > 0 And SP.BaseSpringMethod > 0 Then
            For i As Integer = 0 To SP.TreatSlabAsPlug.GetUpperBound(0)
                If SP.TreatSlabAsPlug(i) Then
                    Dim unL As Double = SP.Lfree
                    If SP.UseCustomUnbraced Then unL = Math.Min(unL, SP.LuV * 2)
                    Dim kGcalc As Double = SP.ReturnBaseSubgradeModulus(i, DS, MySoils, P3.Slabs, P3.Borings, P3)
                    ' tNew receives the factor's trace text by reference and is appended only when
                    ' comments are enabled.
                    Dim EGcalcFactor As Double = SP.SlabStiffnessChangeForSubgradeReactionSprings(SL, unL, kGcalc, MyI, tNew, tempSpace1)
                    EIperm = EIperm * EGcalcFactor
                    If Not OptionIgnoreParatieCommentsB Then
                        CalcString1 = CalcString1 & tNew
                        CalcString1 = CalcString1 & tempSpace1 & "* Ixx= Ixx * (" & Math.Round(EGcalcFactor, 3) & ")= " & Math.Round(EIperm, 4) & vbCrLf
                    End If
                    Exit For
                End If
            Next
        End If

        ' Any plug flag zeroes the dead load, since that load is carried by the ground at
        ' activation.
        If SP.MomentEffective > 0 Then
            For i As Integer = 0 To SP.TreatSlabAsPlug.GetUpperBound(0)
                If SP.TreatSlabAsPlug(i) Then
                    Winelastic = 0
                    CalcString1 = CalcString1 & tempSpace1 & "*Deadload for slab set to zero because slab is treated as baseslab, load goes to ground at activation." & vbCrLf
                    Exit For
                End If
            Next
        End If
        Dim tempstring1a As String = ""
        If SP.IsSlave Then tempstring1a = " SLAVE"
        ' Record fields are name, elevation Z, material, EA, EI, dead load rounded to 5 places and
        ' an optional SLAVE, followed by a blank line. EA and EI are written unrounded.
        PAR_GEN_SLAB = tempSpace1 & "slab " & ename & " " & SP.Z & " " & mat & " " & EAperm & " " & EIperm & " " & Math.Round(Winelastic, 5) & tempstring1a & vbCrLf & vbCrLf

    End Function
    ''' <summary>
    ''' Area per unit spacing with the same user stiffness adjustment as PAR_GEN_SLAB, but without a
    ''' unit divisor or modulus ratio. ReturnInLengthUnits multiplies the result by ConvDX².
    ''' </summary>
    Function SLAB_SUPPORT_A(ByRef SP As MOD_Supports.Support, ByRef SL As MOD_ConcreteSections.ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation, ReturnInLengthUnits As Boolean) As Double
        Dim A As Double = SL.A / SP.S
        Dim WinAdjust As Double = SP.StiffAdjustPercent / 100
        If Not SP.AdjustStiffness Then WinAdjust = 1
        A = A * WinAdjust
        If ReturnInLengthUnits Then A = A * (MyI.ConvDX ^ 2)
        Return A
    End Function
    ''' <summary>
    ''' Axial stiffness per unit spacing, from the unconverted area, SL.E and the project's ConvFY.
    ''' </summary>
    Function SLAB_SUPPORT_EA(ByRef SP As MOD_Supports.Support, ByRef SL As MOD_ConcreteSections.ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        Return SLAB_SUPPORT_A(SP, SL, MyI, False) * SL.E * MyI.ConvFY
    End Function
    ''' <summary>
    ''' Inertia per unit spacing with no stiffness adjustment. ReturnInLengthUnits multiplies the
    ''' result by ConvDX⁴.
    ''' </summary>
    Function SLAB_SUPPORT_I(ByRef SP As MOD_Supports.Support, ByRef SL As MOD_ConcreteSections.ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation, ReturnInLengthUnits As Boolean) As Double
        Dim I As Double
        If ReturnInLengthUnits Then
            I = SL.Ixx * (MyI.ConvDX ^ 4) / SP.S
        Else
            I = SL.Ixx / SP.S
        End If
        Return I
    End Function
    ''' <summary>
    ''' Both branches start from the unconverted inertia and differ only in the squared length
    ''' factor: ConvDX when ReturnInLengthUnits is set, ConvLD otherwise.
    ''' </summary>
    Function SLAB_SUPPORT_EI(ByRef SP As MOD_Supports.Support, ByRef SL As MOD_ConcreteSections.ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation, ReturnInLengthUnits As Boolean) As Double
        Dim EI As Double
        If ReturnInLengthUnits Then
            EI = SLAB_SUPPORT_I(SP, SL, MyI, False) * SL.E * MyI.ConvFY * MyI.ConvDX ^ 2
        Else
            EI = SLAB_SUPPORT_I(SP, SL, MyI, False) * SL.E * MyI.ConvFY * MyI.ConvLD ^ 2
        End If
        Return EI
    End Function

End Module

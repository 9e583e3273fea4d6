Imports DeepEx.Z01_General_Functions
Imports HelixPile.MOD_FiniteElement
Imports HelixPile.MOD_JAXASupport
Imports HelixPile.MOD_Steel
Imports HelixPile.MOD_STR
Imports HelixPile.MOD_WallResults
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_RT_WALL
Imports HelixPile.MOD_NA
Imports HelixPile.MOD_STAGE
Imports MathNet.Numerics
Imports MathNet.Numerics.Interpolation
Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' The order of calls matters. SaNoFriction is filled right after Drive_Ka, before any friction
    ''' recalculation can change Sa, and R is copied into Sa only after MODIFY_WALLsprings_ChangeKa
    ''' has run. Soils goes to the friction recalculations, while MySoils goes to the spring
    ''' modification.
    ''' </summary>
    Public Sub SetupActiveEarthPressuresInitial(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Dr_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef EchoString As String, ByRef MySpaceS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef Windex As Integer, ByRef TXT_Up As System.Windows.Forms.TextBox, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef Soils As List(Of MODsoils.Soil))
        ' Calc_Message is overwritten, not appended, at the start of each call, so it holds only
        ' this stage's header.
        Calc_Message = "Stage " & MyN & " Calculations " & vbCrLf
        Calc_Message = Calc_Message & "Conventional: Active Driving Pressure Calculations" & vbCrLf
        ' Any exception from the text box update or the scratch writer is swallowed, so a logging
        ' failure never stops the pressure calculation.
        Try
            Call Update_TXTbox(TXT_Up, Calc_Message)
            If MyScratch IsNot Nothing Then
                Call MyScratch.Writemsg(MySpaceS & "Conventional: Active Driving Pressure Calculations")
            End If
        Catch ex As Exception
        End Try
        Call Drive_Ka(MyN, MyW, Dr_Side)
        ' Captures Sa before the wall-friction branches below, so SaNoFriction keeps the values
        ' from before the recalculation.
        Call PassSpringSaToSaInitial(MyN, MyW, Dr_Side)
        If Not MyWinst.UseRT_Wall Then
            ' Without an RT wall, a recalculation happens only when the stage asks for wall
            ' friction or the wall is inclined. An inclined wall takes the Bwall variant even when
            ' the stage flag is also set.
            If MyST.UseWallFRA Or MyWinst.WallIsInclined Then
                'Wall friction is used on the driving side
                If MyWinst.WallIsInclined Then
                    Call MyXML.Add_SimpleText("Wall friction is used on the driving side. Recalculate driving lateral soil pressures for vertical wall:")
                    Call Drive_ReCALC_WallFriction_With_Bwall(MyN, Dr_Side, MyW, MyST, False, True, EchoString, MySpaceS & vbTab, MyWinst, Soils)
                    If MyScratch IsNot Nothing Then
                        Call MyScratch.Writemsg(EchoString)
                    End If

                Else
                    Call MyXML.Add_SimpleText("Wall friction is used on the driving side. Recalculate driving lateral soil pressures for vertical wall:")
                    ' Cleared so the scratch writer receives only the echo text produced by this
                    ' recalculation.
                    EchoString = ""
                    Call Drive_ReCALC_WallFriction(MyN, Dr_Side, MyW, MyST, EchoString, MySpaceS & vbTab, True, MyXML, MyWinst, Soils, DS.ProjectInfo)
                    If MyScratch IsNot Nothing Then
                        Call MyScratch.Writemsg(EchoString)
                    End If
                End If
            End If
        Else
            ' This repeats the outer Else condition, so it is true whenever this branch is
            ' reached.
            If MyWinst.UseRT_Wall Then
                EchoString = ""
                ' The RT-wall angles come from the staging entry at Windex and must be set before
                ' the recalculation that follows reads them.
                Call Set_RT_Wall_Angles(DS.Staging(Windex).RT_Wal, MyW, MyWinst)
                Call Drive_ReCALC_WallFriction_With_Bwall(MyN, Dr_Side, MyW, MyST, False, True, EchoString, MySpaceS & vbTab, MyWinst, Soils)
                If MyScratch IsNot Nothing Then
                    Call MyScratch.Writemsg(EchoString)
                End If
                ' Cleared after writing, so the caller gets back an empty EchoString on the
                ' RT-wall path.
                EchoString = ""
            End If
        End If
        ' Runs on every branch, with the flag True and a factor of 1.0, before the reactions are
        ' copied into Sa.
        Call MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, MyWinst, 1.0#)

        Call PassSpringReactionsToSa(MyN, MyW, Dr_Side)
    End Sub
    Public Sub SetupActiveEarthPressuresAnisotropicDiscrete(ByRef MyN As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef ST As MOD_StageClass.Stage, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef w As MOD_WallResults.WallResults, ByRef alphaSurDR As Double, ByRef DR_SIDE As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyI As MODprojectInfo.ProjectInformation)
        'for each soil with discrete strength anisotropy
        'scan array for each soil
        If MODsoils.Soil.SoilsHaveDiscreteAnisotropy(MySoils) Then
            ' Holds positions in MySoils, so they match the SoilIndex values the per-spring
            ' routine checks with Contains.
            Dim vd As New List(Of Integer)
            For i = 0 To MySoils.Count - 1
                If MySoils(i).AnisotropyModel = MODsoils.Soil.AnisotropyModels.DiscreteStrengthProfiles Then
                    vd.Add(i)
                End If
            Next
            Dim ND As Double
            ND = w.GetNd()
            ' Any side value of 0 or less selects the left arrays; any positive value selects the
            ' right arrays.
            If DR_SIDE <= 0 Then
                For j As Integer = 0 To ND
                    Call SetupActiveEarthPressuresAnisotropicDiscreteSoilSpring(MyN, w.SpLI(j), ST, w.SvTL(j, MyN), w.WpresL(j, MyN), MyWinst, w, alphaSurDR, DR_SIDE, tempUserCode, MySoils, vd, MyI)
                    Call SetupActiveEarthPressuresAnisotropicDiscreteSoilSpring(MyN, w.SpLJ(j), ST, w.SvTL(j, MyN), w.WpresL(j, MyN), MyWinst, w, alphaSurDR, DR_SIDE, tempUserCode, MySoils, vd, MyI)
                Next
                ' Runs after the loop, so the last J spring's reaction ends at zero even if the
                ' loop just raised it.
                w.SpLJ(CInt(ND)).R(MyN) = 0
            Else
                For j As Integer = 0 To ND
                    Call SetupActiveEarthPressuresAnisotropicDiscreteSoilSpring(MyN, w.SpRI(j), ST, w.SvTR(j, MyN), w.WpresR(j, MyN), MyWinst, w, alphaSurDR, DR_SIDE, tempUserCode, MySoils, vd, MyI)
                    Call SetupActiveEarthPressuresAnisotropicDiscreteSoilSpring(MyN, w.SpRJ(j), ST, w.SvTR(j, MyN), w.WpresR(j, MyN), MyWinst, w, alphaSurDR, DR_SIDE, tempUserCode, MySoils, vd, MyI)
                Next
                w.SpRJ(CInt(ND)).R(MyN) = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Skips springs that are inactive in this stage or whose soil is not in vd. Drained or
    ''' undrained behaviour applies only to SoilType 1. Modes 1 and 3 force undrained, and mode 2
    ''' follows the soil's own flag. For example, mode 2 with IsUndrained False stays drained, and
    ''' any other mode stays drained.
    ''' </summary>
    Public Sub SetupActiveEarthPressuresAnisotropicDiscreteSoilSpring(ByRef MyN As Integer, ByRef s As MOD_SoilSpringDeepEX.SoilSpring, ByRef ST As MOD_StageClass.Stage, ByRef svt As Double, ByRef U As Double, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef w As MOD_WallResults.WallResults, ByRef alphaSurDR As Double, ByRef DR_SIDE As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MySoils As List(Of MODsoils.Soil), ByRef vd As List(Of Integer), ByRef MyI As MODprojectInfo.ProjectInformation)
        If s.IsActive(MyN) Then
            'it has an anisotropic soil
            If vd.Contains(s.SoilIndex(MyN)) Then
                Dim isUndrained As Boolean = False
                If s.SoilType(MyN) = 1 Then
                    Select Case ST.UndrainedAnalysis
                        Case 1, 3
                            isUndrained = True
                        Case 2
                            If MySoils(s.SoilIndex(MyN)).IsUndrained Then
                                isUndrained = True
                            End If
                    End Select
                End If
                ' phiW stays 0 unless the stage uses wall adhesion for Ka. Otherwise the adhesion
                ' percent becomes a fraction, for example 50 gives 0.5.
                Dim phiW As Double = 0
                If ST.UseWallKaC Then
                    phiW = (MyWinst.adhesionPerSu / 100)
                End If
                ' The wedge calculation reads its layers from PhreaticS, which is filled from the
                ' spring's soil through CopyTo.
                Dim PhreaticS As New MODsoils.Soil(False)
                Call MySoils(s.SoilIndex(MyN)).CopyTo(PhreaticS, False, False)
                Dim rFR As Double = 0
                rFR = Return_ActiveWallFrictionDeltaRAD(MyWinst, s.Fr(MyN))
                Dim saT As Double
                ' Factors C, Su and Fr are always taken from the first entry S(0) of the user
                ' code, and the fourth argument is fixed at 0.
                saT = MOD_SlopeActivePassive.ActivePassivePressureCalculator.ActiveSoilPressureWedgeDiscreteStrengthProfs(PhreaticS.AnistropyLayers, DR_SIDE, rFR, 0.0R, MODsoils.Soil.AnisotropyModels.DiscreteStrengthProfiles, alphaSurDR, svt, U, phiW, isUndrained, tempUserCode.S(0).F_C, tempUserCode.S(0).F_Su, tempUserCode.S(0).F_Fr, MyI)
                ' Active pressure can only rise here. With Sa = 12 and saT = 15 the result is 15,
                ' while saT = 9 leaves 12. R is raised the same way.
                s.Sa(MyN) = Math.Max(s.Sa(MyN), saT)
                s.R(MyN) = Math.Max(s.R(MyN), saT)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the active routine on the resisting side, with the same node loop, vd list and
    ''' zeroing of the last J spring's reaction.
    ''' </summary>
    Public Sub SetupPassiveEarthPressuresAnisotropicDiscrete(ByRef MyN As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef ST As MOD_StageClass.Stage, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef w As MOD_WallResults.WallResults, ByRef alphaSurRES As Double, ByRef RS_SIDE As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyI As MODprojectInfo.ProjectInformation)

        'for each soil with discrete strength anisotropy
        'scan array for each soil
        If MODsoils.Soil.SoilsHaveDiscreteAnisotropy(MySoils) Then
            Dim vd As New List(Of Integer)
            For i = 0 To MySoils.Count - 1
                If MySoils(i).AnisotropyModel = MODsoils.Soil.AnisotropyModels.DiscreteStrengthProfiles Then
                    vd.Add(i)
                End If
            Next
            Dim ND As Double
            ND = w.GetNd()
            If RS_SIDE <= 0 Then
                For j As Integer = 0 To ND
                    Call SetupPassiveEarthPressuresAnisotropicDiscreteSoilSpring(MyN, w.SpLI(j), ST, w.SvTL(j, MyN), w.WpresL(j, MyN), MyWinst, w, alphaSurRES, RS_SIDE, tempUserCode, MySoils, vd, MyI)
                    Call SetupPassiveEarthPressuresAnisotropicDiscreteSoilSpring(MyN, w.SpLJ(j), ST, w.SvTL(j, MyN), w.WpresL(j, MyN), MyWinst, w, alphaSurRES, RS_SIDE, tempUserCode, MySoils, vd, MyI)
                Next
                w.SpLJ(CInt(ND)).R(MyN) = 0
            Else
                For j As Integer = 0 To ND
                    Call SetupPassiveEarthPressuresAnisotropicDiscreteSoilSpring(MyN, w.SpRI(j), ST, w.SvTR(j, MyN), w.WpresR(j, MyN), MyWinst, w, alphaSurRES, RS_SIDE, tempUserCode, MySoils, vd, MyI)
                    Call SetupPassiveEarthPressuresAnisotropicDiscreteSoilSpring(MyN, w.SpRJ(j), ST, w.SvTR(j, MyN), w.WpresR(j, MyN), MyWinst, w, alphaSurRES, RS_SIDE, tempUserCode, MySoils, vd, MyI)
                Next
                w.SpRJ(CInt(ND)).R(MyN) = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same filtering and drained or undrained choice as the active spring routine. The differences
    ''' are that adhesion depends on UseWallKpC and the friction value also uses the stage.
    ''' </summary>
    Public Sub SetupPassiveEarthPressuresAnisotropicDiscreteSoilSpring(ByRef MyN As Integer, ByRef s As MOD_SoilSpringDeepEX.SoilSpring, ByRef ST As MOD_StageClass.Stage, ByRef svt As Double, ByRef U As Double, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef w As MOD_WallResults.WallResults, ByRef alphaSurRES As Double, ByRef RS_SIDE As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MySoils As List(Of MODsoils.Soil), ByRef vd As List(Of Integer), ByRef MyI As MODprojectInfo.ProjectInformation)
        If s.IsActive(MyN) Then
            'it has an anisotropic soil
            If vd.Contains(s.SoilIndex(MyN)) Then

                Dim isUndrained As Boolean = False
                If s.SoilType(MyN) = 1 Then
                    Select Case ST.UndrainedAnalysis
                        Case 1, 3
                            isUndrained = True
                        Case 2
                            If MySoils(s.SoilIndex(MyN)).IsUndrained Then
                                isUndrained = True
                            End If
                    End Select
                End If
                Dim phiW As Double = 0
                ' Adhesion enters only when the stage uses wall adhesion for Kp; the percent
                ' becomes a fraction, for example 30 gives 0.3.
                If ST.UseWallKpC Then
                    phiW = (MyWinst.adhesionPerSu / 100)
                End If
                Dim PhreaticS As New MODsoils.Soil(False)
                Call MySoils(s.SoilIndex(MyN)).CopyTo(PhreaticS, False, False)
                Dim rFR As Double = 0
                rFR = ReturnPassiveDFR(s.Fr(MyN), ST, MyWinst)
                Dim SPT As Double
                ' As on the active side, the factors come from S(0) of the user code and the
                ' fourth argument is 0.
                SPT = MOD_SlopeActivePassive.ActivePassivePressureCalculator.PassiveSoilPressureWedgeDiscreteStrengthProfs(PhreaticS.AnistropyLayers, RS_SIDE, rFR, 0, MODsoils.Soil.AnisotropyModels.DiscreteStrengthProfiles, alphaSurRES, svt, U, phiW, isUndrained, tempUserCode.S(0).F_C, tempUserCode.S(0).F_Su, tempUserCode.S(0).F_Fr, MyI)
                ' Passive pressure can only drop here. With Sp = 80 and SPT = 60 the result is 60,
                ' while SPT = 95 leaves 80. R is capped the same way.
                s.Sp(MyN) = Math.Min(s.Sp(MyN), SPT)
                s.R(MyN) = Math.Min(s.R(MyN), SPT)
            End If
        End If
    End Sub

    Public Sub PassSpringReactionsToSa(ByRef MyN As Integer, ByVal MyW As WallResults, ByRef DR_Side As Integer)
        Dim ND As Integer
        Dim i As Integer
        ND = MyW.GetNd()

        If DR_Side <= 0 Then
            For i = 0 To ND
                MyW.SpLI(i).Sa(MyN) = MyW.SpLI(i).R(MyN)
                MyW.SpLJ(i).Sa(MyN) = MyW.SpLJ(i).R(MyN)
            Next
        Else
            For i = 0 To ND
                MyW.SpRI(i).Sa(MyN) = MyW.SpRI(i).R(MyN)
                MyW.SpRJ(i).Sa(MyN) = MyW.SpRJ(i).R(MyN)
            Next
        End If

    End Sub
    Public Sub PassSpringSaToSaInitial(ByRef MyN As Integer, ByVal MyW As WallResults, ByRef DR_Side As Integer)
        Dim ND As Integer
        Dim i As Integer
        ND = MyW.GetNd()

        If DR_Side <= 0 Then
            For i = 0 To ND
                MyW.SpLI(i).SaNoFriction(MyN) = MyW.SpLI(i).Sa(MyN)
                MyW.SpLJ(i).SaNoFriction(MyN) = MyW.SpLJ(i).Sa(MyN)
            Next
        Else
            For i = 0 To ND
                MyW.SpRI(i).SaNoFriction(MyN) = MyW.SpRI(i).Sa(MyN)
                MyW.SpRJ(i).SaNoFriction(MyN) = MyW.SpRJ(i).Sa(MyN)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Rmax and Rmin are reset to 0 first, so Rmax never ends below 0 and Rmin never above 0. The
    ''' stage count comes from SP(0).IsActive and is used for every support. The FE and conventional
    ''' passes set a starting Rmax for tiebacks, horizontal struts and anchors. The per-stage loop
    ''' then adds forces and stress-check maxima.
    ''' </summary>
    Public Sub Calculate_RsupportEnvelopes(ByRef SP As List(Of MOD_Supports.Support), ByRef DS As MOD_DesignSection.DesignSection, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter)
        Dim j As Integer
        Dim i As Integer
        Dim NI As Integer
        NI = SP.Count - 1
        ' An empty support list exits before SP(0) is read below.
        If NI < 0 Then Exit Sub
        For j = 0 To NI
            SP(j).Rmax = 0
            SP(j).Rmin = 0
        Next
        Dim NS As Integer = 0
        NS = SP(0).IsActive.GetUpperBound(0)


        If DS.UseFE Then
            For j = 0 To NI
                If SP(j).Type = MOD_Supports.Support.SupType.Tieback Or SP(j).Type = MOD_Supports.Support.SupType.HorizontalStrut Or SP(j).Type = MOD_Supports.Support.SupType.Anchor Then
                    If SP(j).FEMres IsNot Nothing Then
                        For i = 0 To NS
                            ' A failure for one stage is swallowed, and the loop goes on with the
                            ' next stage.
                            Try
                                SP(j).Rmax = Math.Max(SP(j).Rmax, SP(j).SoilReinfResults(i).TmaxFE)
                            Catch _Ex As Exception

                            End Try
                        Next
                    End If
                End If
            Next
        End If
        If DS.UseConventional Then
            For j = 0 To NI
                If SP(j).Type = MOD_Supports.Support.SupType.Tieback Or SP(j).Type = MOD_Supports.Support.SupType.HorizontalStrut Or SP(j).Type = MOD_Supports.Support.SupType.Anchor Then
                    If SP(j).SoilReinfResults IsNot Nothing Then
                        For i = 0 To NS
                            Try
                                If SP(j).SoilReinfResults(i).MobLE IsNot Nothing Then
                                    SP(j).Rmax = Math.Max(SP(j).Rmax, SP(j).SoilReinfResults(i).MobLEmax)
                                End If
                            Catch _Ex As Exception

                            End Try
                        Next
                    End If
                End If
            Next
        End If

        ' iMax and Pmax are reused for every support and stage in the loop below.
        Dim iMax As Integer
        Dim Pmax As Double
        For j = 0 To NI
            ' Only the per-support maxima are reset. The per-stage StressCheck arrays keep their
            ' earlier values and are only raised below.
            SP(j).StressCheckMax = 0
            SP(j).StressCheckMaxGEO = 0
            SP(j).StressCheckMaxSTR = 0
            For i = 0 To NS
                If SP(j).IsActive(i) Then
                    SP(j).Rmax = Math.Max(SP(j).Rmax, SP(j).Fx(i))
                    SP(j).Rmin = Math.Min(SP(j).Rmin, SP(j).Fx(i))
                    If DS.UseFE Then
                        SP(j).Rmax = Math.Max(SP(j).Rmax, SP(j).ReturnFmax(i, False))
                        SP(j).Rmin = Math.Min(SP(j).Rmin, SP(j).ReturnFmin(i))
                    End If
                    If DS.UseConventional Then
                        If SP(j).Type = MOD_Supports.Support.SupType.Tieback Or SP(j).Type = MOD_Supports.Support.SupType.HorizontalStrut Or SP(j).Type = MOD_Supports.Support.SupType.Anchor Then
                            'calculate the mobilized anchor load
                            If SP(j).SoilReinfResults IsNot Nothing Then
                                Try
                                    If SP(j).SoilReinfResults(i).MobLE IsNot Nothing Then
                                        'get the enxt maximum length from the embedment
                                        iMax = Array_FindMaxPoint(SP(j).SoilReinfResults(i).MobLE)
                                        ' Index 0 is excluded, so a maximum at the first point
                                        ' leaves the stress checks unchanged.
                                        If iMax > 0 Then
                                            Pmax = SP(j).SoilReinfResults(i).sFu(iMax)
                                            If Pmax > 0 Then
                                                ' The ratio is mobilized load over capacity at iMax.
                                                ' For example, 30 / 40 gives 0.75. When the capacity
                                                ' is 0 or less, Pmax is set to 100 instead.
                                                Pmax = SP(j).SoilReinfResults(i).MobLE(iMax) / Pmax
                                            Else
                                                Pmax = 100
                                            End If
                                            SP(j).StressCheckGEO(i) = Math.Max(SP(j).StressCheckGEO(i), Pmax)
                                            SP(j).StressCheck(i) = Math.Max(SP(j).StressCheck(i), SP(j).StressCheckGEO(i))
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    End If
                    ' The >= comparison lets later stages win ties. If stages 2 and 5 both give
                    ' 0.8, iSTmaxCHK ends at 5. If every check is 0, the index becomes the last
                    ' active stage.
                    If SP(j).StressCheck(i) >= SP(j).StressCheckMax Then
                        SP(j).StressCheckMax = Math.Max(SP(j).StressCheckMax, SP(j).StressCheck(i))
                        SP(j).iSTmaxCHK = i
                    End If
                    If SP(j).StressCheckGEO(i) >= SP(j).StressCheckMaxGEO Then
                        SP(j).StressCheckMaxGEO = Math.Max(SP(j).StressCheckMaxGEO, SP(j).StressCheckGEO(i))
                        SP(j).iSTmaxGEO = i
                    End If
                    If SP(j).StressCheckSTR(i) >= SP(j).StressCheckMaxSTR Then
                        SP(j).StressCheckMaxSTR = Math.Max(SP(j).StressCheckMaxSTR, SP(j).StressCheckSTR(i))
                        SP(j).iSTmaxSTR = i

                    End If
                End If
            Next
            ' STRmax is not reset here, so it keeps the largest value from any earlier call as
            ' well.
            DS.STRmax = Math.Max(DS.STRmax, SP(j).StressCheckMax)
            ' Both scratch messages are written once per support, after its stages are scanned.
            If MyScratch IsNot Nothing Then
                Call MyScratch.Writemsg("        examine max stress check bending and supports")
            End If
            If MyScratch IsNot Nothing Then
                Call MyScratch.Writemsg("        Max stress check: STRmax= " & DS.STRmax)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Only raises Rmax/RmaxST/RmaxEND and lowers the matching minimum arrays, indexed (support,
    ''' stage), and never resets them. Repeated calls therefore build an envelope across calls. Any
    ''' exception ends all remaining updates without a report.
    ''' </summary>
    Public Sub Calculate_RsupportMaxMin(ByRef SP As List(Of MOD_Supports.Support), ByRef ST As List(Of MOD_StageClass.Stage), ByRef Rmax(,) As Double, ByRef Rmin(,) As Double, ByRef RmaxST(,) As Double, ByRef RminST(,) As Double, ByRef RmaxEND(,) As Double, ByRef RminEND(,) As Double, ByRef UseSprings As Boolean)
        'very conservative.  Calcs the support load that is always max or min
        If SP.Count = 0 Then Exit Sub
        Dim NI As Integer
        Dim j As Integer
        Dim i As Integer
        Dim NS As Integer
        Try
            NI = SP.Count - 1

            ' The stage count from SP(0) is used for every support and also indexes ST.
            NS = SP(0).IsActive.GetUpperBound(0)
            For j = 0 To NI
                For i = 0 To NS

                    If SP(j).IsActive(i) Then
                        ' True unless springs are in use and this stage's spring is not
                        ' calculated, so only that combination skips the stage.
                        If Not (Not ST(i).SpringIsCalculated And UseSprings) Then
                            Rmax(j, i) = Math.Max(Rmax(j, i), SP(j).Fx(i))
                            Rmin(j, i) = Math.Min(Rmin(j, i), SP(j).Fx(i))
                            RmaxST(j, i) = Math.Max(RmaxST(j, i), SP(j).FxST(i))
                            RminST(j, i) = Math.Min(RminST(j, i), SP(j).FxST(i))
                            RmaxEND(j, i) = Math.Max(RmaxEND(j, i), SP(j).FxEND(i))
                            RminEND(j, i) = Math.Min(RminEND(j, i), SP(j).FxEND(i))

                        End If
                    End If

                Next

            Next
        Catch ex As Exception

        End Try



    End Sub


End Module

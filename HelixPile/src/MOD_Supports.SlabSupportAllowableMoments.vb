' Supports a staged retaining-wall analysis by finding where a line load meets a
' soil-reinforcement line, choosing result records and drawing colours per stage, and taking force
' extremes and stage activity from per-stage arrays. Its second part checks a support that is
' modelled as a reinforced concrete slab. It copies the slab, builds its design strengths and
' interaction envelope, and gets shear capacities. It then reads allowable axial loads and moments
' from that envelope and turns them into stress ratios stored per stage on the Support. Every
' per-stage array is indexed by the stage number, and IsActive sets how many stages a support has.
Imports HelixPile.MOD_GRPD_Design_Codes
Imports HelixPile.MOD_Global_Variables_COM
Imports HelixPile.ModMain
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_BEAMloads
Imports HelixPile.MOD_Loads
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_Nodes
Imports HelixPile.MOD_Tiebacks
Imports HelixPile.MOD_SoilReinforcement
Imports HelixPile.MOD_LaneLoads
Imports System.Runtime.CompilerServices
Imports HelixPile.MOD_DrawDeepEX2D
Imports HelixPile.MOD_Mathematical_Functions
Imports HelixPile.MOD_RC_Slab

Partial Module MOD_Supports

    Partial Public Class Support

        ''' <summary>
        ''' Finds the first reinforcement segment whose horizontal span contains the load's X and
        ''' gets the reinforcement elevation Zz there from Find_VALinBetweenX. Only when the load at
        ''' stage MyN sits at or above Zz is the load written to that segment, as Pz times LF. A
        ''' load below the line, a vertical line (equal end X) or a load outside the line's X range
        ''' leaves QLy unchanged.
        ''' </summary>
        Public Shared Sub SoilReinf_Line_QyLineLoad(ByRef RL As MOD_SoilReinforcement.SoilReinforcementStageResult, ByRef MyN As Integer, ByRef L As MOD_LineLoads.LineLoad, ByRef LF As Double)
            If RL.Xi Is Nothing Then Exit Sub
            Dim LLup As Integer = RL.Xi.GetUpperBound(0)
            ' Equal first and last X means the line has no horizontal extent, so no segment could
            ' be bracketed.
            If RL.Xi(0) = RL.Xi(LLup) Then Exit Sub
            Dim Xmax As Double = Math.Max(RL.Xi(0), RL.Xi(LLup))
            Dim Xmin As Double = Math.Min(RL.Xi(0), RL.Xi(LLup))
            If L.X < Xmin Or L.X > Xmax Then Exit Sub
            For index As Integer = 0 To LLup - 1
                If Math.Min(RL.Xi(index), RL.Xi(index + 1)) > L.X Or Math.Max(RL.Xi(index + 1), RL.Xi(index)) < L.X Then Continue For
                Dim Zz As Double = Mod_Math.Find_VALinBetweenX(L.X, RL.Xi(index), RL.Zi(index), RL.Xi(index + 1), RL.Zi(index + 1))
                ' Only the first bracketing segment is tested; whether the load is above or below
                ' it, the loop ends there.
                If L.Z(MyN) >= Zz Then
                    RL.QLy(index) = L.Pz(MyN) * LF
                    Exit Sub
                Else
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Angle is in degrees, and the total length Lfree + Lfix is projected back from (X, Z).
        ''' For example, Angle 30 and length 10 give X − 8.66 and Z − 5.
        ''' </summary>
        Function ReturnEndPointTBnotConnectedEnd() As Node3D
            Return New Node3D With {.X = X - (Lfree + Lfix) * Math.Cos(RAD(Angle)), .Z = Z - (Lfree + Lfix) * Math.Sin(RAD(Angle))}
        End Function

        ''' <summary>
        ''' Computes the same end point as ReturnEndPointTBnotConnectedEnd.
        ''' </summary>
        Public Function GetEndPoint() As Node3D
            Return New Node3D With {.X = X - (Lfree + Lfix) * Math.Cos(RAD(Angle)), .Z = Z - (Lfree + Lfix) * Math.Sin(RAD(Angle))}
        End Function


        ''' <summary>
        ''' For a helical pile, returns the XML record of the stress point with the largest
        ''' StressCheck at stage MyN. A tie keeps the first such point, and Nothing is returned when
        ''' no pile results exist. Any other support type returns its own MyXML entry for that
        ''' stage.
        ''' </summary>
        Public Function GetXMLcriticalResults(ByRef MyN As Integer) As MyXML_Result
            Select Case Type
                Case SupportType.HELICAL_PILE
                    If MyPileRes IsNot Nothing Then
                        Dim ImaxS As Integer = 0
                        Dim smax As Double = MyPileRes.StressPoints(MyN).PYpileRES(0).StressCheck
                        For i = 0 To MyPileRes.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                            If MyPileRes.StressPoints(MyN).PYpileRES(i).StressCheck > smax Then
                                ImaxS = i
                                smax = MyPileRes.StressPoints(MyN).PYpileRES(i).StressCheck
                            End If
                        Next
                        Return MyPileRes.StressPoints(MyN).MyXML(ImaxS)
                    Else
                        Return Nothing
                    End If
                Case Else
                    Return MyXML(MyN)
            End Select
        End Function

        ''' <summary>
        ''' Starts from the tieback's strand colour. Only when deflection drawing is switched on and
        ''' the 3D frame has been solved is it replaced by a TB_LOADS stress colour. The stage index
        ''' is clamped to the last IsActive entry so a later stage number still reads a valid
        ''' support stage.
        ''' </summary>
        Function ReturnSTRcolor(ByRef MyN As Integer, ByRef TB As Tieback, ByRef MyDrawResults() As Boolean, ByRef Frame3DIsCalculated As Boolean) As Color
            ReturnSTRcolor = TB.StrandColor
            If MyDrawResults(ResultsType.TB_DEFLECTION) And Frame3DIsCalculated Then
                Dim INDsupp As Integer = Math.Min(MyN, IsActive.GetUpperBound(0))
                ReturnSTRcolor = MOD_DrawDeepEX2D.DrawDeepEX2D.SupportStressColor(Me, INDsupp, ResultsType.TB_LOADS, 0)
            End If
        End Function

        ''' <summary>
        ''' Works like ReturnSTRcolor, but starts from the fixed-length colour and uses GEO_DEFORM
        ''' results.
        ''' </summary>
        Function ReturnGEOcolor(ByRef MyN As Integer, ByRef TB As Tieback, ByRef MyDrawResults() As Boolean, ByRef Frame3DIsCalculated As Boolean) As Color
            ReturnGEOcolor = TB.FixColor
            If MyDrawResults(ResultsType.TB_DEFLECTION) And Frame3DIsCalculated Then
                Dim INDsupp As Integer = Math.Min(MyN, IsActive.GetUpperBound(0))
                ReturnGEOcolor = MOD_DrawDeepEX2D.DrawDeepEX2D.SupportStressColor(Me, INDsupp, ResultsType.GEO_DEFORM, 0)
            End If
        End Function

        ''' <summary>
        ''' Only grouted tiebacks and helical piles use their Angle; every other type keeps 0 and so
        ''' is never steep. A support counts as steep when |tan(angle)| ≥ 0.5, about 26.6°. For
        ''' example, 30° gives 0.577 (True) and 20° gives 0.364, which falls through to the Boolean
        ''' default False.
        ''' </summary>
        Function SupportIsSteep() As Boolean
            Dim Anglesupp As Double = 0
            Select Case Type
                Case SupportType.TIEBACK_GROUTED
                    Anglesupp = RAD(Angle)
                Case SupportType.HELICAL_PILE
                    Anglesupp = RAD(Angle)
            End Select
            If Math.Abs(Math.Tan(Anglesupp)) >= 0.5 Then Return True
        End Function

        ''' <summary>
        ''' Returns 0 when there are no reinforcement results, and −1 when no stage is active.
        ''' Otherwise it returns the smallest ReturnFstarMin over active stages; the −1 start value
        ''' marks "not yet set" so the first active value is taken as is.
        ''' </summary>
        Function ReturnFstarMin() As Double
            If SoilReinfResults Is Nothing Then
                Return 0
            End If
            Dim RES As Double = -1
            For i = 0 To SoilReinfResults.Count - 1
                ' Result counts can exceed the IsActive length, so later results use the last
                ' stage's activity flag.
                Dim INDsupp As Integer = Math.Min(i, IsActive.GetUpperBound(0))
                If IsActive(INDsupp) Then
                    If RES < 0 Then
                        RES = SoilReinfResults(i).ReturnFstarMin
                    Else
                        RES = Math.Min(RES, SoilReinfResults(i).ReturnFstarMin)
                    End If
                End If
            Next
            Return RES
        End Function

        ''' <summary>
        ''' Starting from 0 means the result is never negative, even if every active stage reports a
        ''' negative value.
        ''' </summary>
        Function ReturnFstarMax() As Double
            If SoilReinfResults Is Nothing Then
                Return 0
            End If
            Dim RES As Double = 0
            For i = 0 To SoilReinfResults.Count - 1
                Dim INDsupp As Integer = Math.Min(i, IsActive.GetUpperBound(0))
                If IsActive(INDsupp) Then
                    RES = Math.Max(RES, SoilReinfResults(i).ReturnFstarMax)
                End If
            Next
            Return RES
        End Function

        ''' <summary>
        ''' The static force Fx at stage MyN is made absolute by default and then raised to the
        ''' dynamic maximum when one exists for that stage. For example, Fx = −50 with a dynamic
        ''' maximum of 30 gives 50.
        ''' </summary>
        Function ReturnFmax(ByRef MyN As Integer, Optional IsABS As Boolean = True) As Double
            ReturnFmax = Fx(MyN)
            If IsABS = True Then
                ReturnFmax = Math.Abs(ReturnFmax)
            End If
            If RmaxDYNAMIC IsNot Nothing Then
                If RmaxDYNAMIC.GetUpperBound(0) >= MyN Then
                    ReturnFmax = Math.Max(ReturnFmax, RmaxDYNAMIC(MyN))
                End If
            End If
        End Function

        ''' <summary>
        ''' Unlike ReturnFmax, keeps the sign of Fx and lowers it to the dynamic minimum when one
        ''' exists for stage MyN.
        ''' </summary>
        Function ReturnFmin(ByRef MyN As Integer) As Double
            ReturnFmin = Fx(MyN)
            If RminDYNAMIC IsNot Nothing Then
                If RminDYNAMIC.GetUpperBound(0) >= MyN Then
                    ReturnFmin = Math.Min(ReturnFmin, RminDYNAMIC(MyN))
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns −1 when the support is never active.
        ''' </summary>
        Function ReturnFirstActiveStage() As Integer
            For istage = 0 To IsActive.GetUpperBound(0)
                If IsActive(istage) Then
                    Return istage
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Builds the message text naming the first inactive stage after MyN. It returns an empty
        ''' string when MyN is at or past the last stage or the support stays active to the end.
        ''' </summary>
        Function ReturnDeactivatedAfterInteger(ByRef MyN As Integer) As String
            Dim UB As Integer = IsActive.GetUpperBound(0)
            If MyN >= UB Then Return ""
            For istage = MyN + 1 To UB
                If Not IsActive(istage) = True Then
                    Return " deactivated at stage " & istage
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' True if any stage flags the slab as a plug; false when the flag array is absent.
        ''' </summary>
        Function TreatedAsPlug() As Boolean
            If TreatSlabAsPlug Is Nothing Then Return False
            For i = 0 To TreatSlabAsPlug.GetUpperBound(0)
                If TreatSlabAsPlug(i) = True Then Return True
            Next
            Return False
        End Function

    End Class


    Partial Public Class Support_New
        ''' <summary>
        ''' Runs the structural check of a slab-type support for one stage. The combination arrays
        ''' set N, so every per-combination array has N+1 entries. Results go to SP's per-stage
        ''' fields. Ultimate values are stored before they are divided by FS_Envelope, and allowable
        ''' values after.
        ''' </summary>
        Sub GenerateFiles_SlabSupportOneStage(ByRef DS As DesignSection, ByRef iSP As Integer, ByRef MCONC() As StructuralMaterial,
                                                            ByRef MREB() As StructuralMaterial, ByRef CC As ConcreteCode, tempFile As String, DSindex As Integer,
                                                            Jobname As String, iStage As Integer,
                                                            PassMNtoSlabSectionB As Boolean, ByRef FS_Envelope As Double,
                                                            ByRef MyXML As MyXML_Result, ByRef Slabs() As ConcreteSection, ByRef SP As Support)
            Dim WORK_Folder_Name As String = "SP" & iSP
            Dim execFile As String = ParentDirectory & "cavr\" & "caver.exe"
            Dim MyString As String = "* LOAD ACTION FILE FOR SUPPORT " & iSP & ", at Elevation: " & Math.Round(SP.Z, 3) & " OF DESIGN SECTION " & DS.Name & vbNewLine
            Dim IsSlabBeam As Boolean
            If SP.Type = SupportType.SLAB_at_BOTTOM Then IsSlabBeam = True
            If IsSlabBeam = False Then
                MyString += "* SUPPORT " & iSP & " DOES NOT HAVE A REINFORCED CONCRETE MEMBER THUS LOADS ARE NOT PRESCRIBED" & vbNewLine
            End If
            Dim _LCnamesFX() As Double
            Dim _LCnamesDYNAMIC() As Double
            Dim _LCnamesV() As Double
            Dim _LCnamesM() As Double
            Dim _LCnamesPRE() As Double
            Dim _LCnamesDW() As Double
            Dim FXcoeff_slab_comb As Double = 1
            Dim MinMaxM_DYNAMIC_FACTOR As Double = 1
            ' Fills the per-combination axial, dynamic, shear, moment, prestress and other arrays
            ' that all later loops index from 0 to N.
            MOD_DesignSection.DetermineSlabSupportCombinations(SP, iStage, _LCnamesFX, _LCnamesDYNAMIC, _LCnamesV,
                                                        _LCnamesM, _LCnamesPRE, _LCnamesDW, FXcoeff_slab_comb, MinMaxM_DYNAMIC_FACTOR, DS.UseFE())

            Dim MyCode As New General_SoilCode
            DS.Return_TempUserCode(iStage, MyCode)
            Dim PHI_MAt As Double = GFRP_DesignCode.Return_PHI_MAT(MyCode, False)

            Dim N As Integer = _LCnamesFX.GetUpperBound(0)
            Dim _FSTARmin(N) As Double
            Dim _FSTARmax(N) As Double
            Dim _MmaxLeft_ULT(N) As Double
            Dim _MmaxRight_ULT(N) As Double
            ' The shared slab definition is copied into MySlab so the section-type and strength
            ' changes below apply only to this check.
            Dim MySlab As New ConcreteSection(0)
            Dim RCmodule2 As New RCsolver

            Dim MyRCdetail As New ConcreteDetailedSection
            Dim iConc As Integer = DS.ConcCodeIndex
            RCmodule2.PassConcreteCodeSettings(CC, DS.ConcCodeIndex)

            'STR CHECKS
            Slabs(SP.Index).Copy(MySlab)
            MySlab.TreatAsSlab = True
            ' Any type other than T or rectangular is treated as a T section. An existing T
            ' section gets web width equal to the larger of web and flange, with the flange set to
            ' match, so it acts with a single width.
            If MySlab.Type <> SectionTypes.T_SECTION Then
                If MySlab.Type <> SectionTypes.RECTANGULAR Then
                    MySlab.Type = SectionTypes.T_SECTION
                End If
            Else
                MySlab.Tw = Math.Max(MySlab.Tw, MySlab.Bf)
                MySlab.Bf = MySlab.Tw
            End If
            Dim ktSlab As Double = RCmodule2.Return_kt(DS.ProjectInfo, ConcreteCodes(iConc))
            MySlab.Fcd = RCmodule2.Return_Fcd(MySlab.Fc, ConcreteCodes(iConc).gConc, ConcreteCodes(iConc).acc, ktSlab)
            MySlab.Fyd = RCmodule2.Return_Fyd(ConcreteCodes(iConc), MySlab.Fy, ConcreteCodes(iConc).gSteel, DS.ProjectInfo)
            MyRCdetail.ConcMatIndex = MySlab.ConcMatIndex
            MyRCdetail.RebarMatIndex = MySlab.RebarMatIndex
            MyRCdetail.SetFromConcreteSection(MySlab, 0, True, True, True, 0, True, 1, MCONC, MREB, DS.ProjectInfo)
            MyRCdetail.GenerateEnvelope(MREB, MCONC, MySlab, ConcreteCodes(iConc), PHI_MAt, DS.ProjectInfo, False, False, 0)

            Dim bShearExceeded As Boolean
            Dim VsShear As Double
            Dim DetailedReport As Boolean
            MyXML.Add_SimpleText("Examine shear capacity at left end of slab:")
            Dim LC As New BeamLoad
            LC.P = 0
            ' Both shear capacities come from the same section with zero axial load, so left and
            ' right get the same inputs. Only the left value is used for the shear ratios below.
            Dim VultLeft As Double = RCmodule2.ConcreteSection_ShearCapacity(MySlab, ConcreteCodes(iConc), MyXML, LC, False, bShearExceeded, VsShear, DetailedReport, DS.ProjectInfo, True, PHI_MAt, 0, 0)
            LC.P = 0
            MyXML.Add_SimpleText("Examine shear capacity at right end of slab:")
            Dim VultRight As Double = RCmodule2.ConcreteSection_ShearCapacity(MySlab, ConcreteCodes(iConc), MyXML, LC, False, bShearExceeded, VsShear, DetailedReport, DS.ProjectInfo, True, PHI_MAt, 0, 0)
            SP.VultL(iStage) = VultLeft
            SP.VultR(iStage) = VultRight
            ' Without PassMNtoSlabSectionB the envelope lives on the local copy and per-stage
            ' allowables are written through the support overload. Otherwise the envelope is
            ' written into the shared Slabs entry, and the ultimate moment checks read from it.
            If Not PassMNtoSlabSectionB Then
                Array_Copy(MyRCdetail.Menv, MySlab.Menv, 0)
                Array_Copy(MyRCdetail.Nenv, MySlab.Nenv, 0)
                SlabAllowableMoments_STRChecksStage(SP, MySlab, iStage, True)
                MySlab.UltimateMoments_STRChecksStageMultiplePoints(MySlab, True, _LCnamesFX, _LCnamesM, _FSTARmin, _FSTARmax, _MmaxRight_ULT)
                MySlab.UltimateMoments_STRChecksStageMultiplePoints(MySlab, False, _LCnamesFX, _LCnamesM, _FSTARmin, _FSTARmax, _MmaxLeft_ULT)
            Else
                Array_Copy(MyRCdetail.Menv, Slabs(SP.Index).Menv, 0)
                Array_Copy(MyRCdetail.Nenv, Slabs(SP.Index).Nenv, 0)
                MySlab.UltimateMoments_STRChecksStageMultiplePoints(Slabs(SP.Index), True, _LCnamesFX, _LCnamesM, _FSTARmin, _FSTARmax, _MmaxRight_ULT)
                MySlab.UltimateMoments_STRChecksStageMultiplePoints(Slabs(SP.Index), False, _LCnamesFX, _LCnamesM, _FSTARmin, _FSTARmax, _MmaxLeft_ULT)
            End If

            Dim LULT(N, 0) As Double
            Dim LRES(N, 0) As Double
            Dim LFREQ(N, 0) As Double
            If Slabs(SP.Index).Rv.Ast > 0 Then Dim StirrupsExist = Slabs(SP.Index).Sh > 0 And Slabs(SP.Index).Sv > 0

            Dim P_STR As Double
            Dim M_STR As Double
            Dim PultSTR As Double
            Dim PallSTR As Double
            Dim MultSTR As Double
            Dim MultTop As Double
            Dim PultComb As Double
            Dim MultComb As Double
            Dim j As Integer
            ' The stage's own axial force and moment are the load point checked against the
            ' envelope below.
            P_STR = SP.Fx(iStage)
            M_STR = SP.M(iStage)
            Try
                If Not PassMNtoSlabSectionB Then
                    SlabAllowableMoments_STRChecksStage(MySlab, True, P_STR, M_STR, PultSTR, PallSTR, MultSTR, MultTop, PultComb, MultComb)
                Else
                    SlabAllowableMoments_STRChecksStage(Slabs(SP.Index), True, _LCnamesFX(j), _LCnamesM(j), PultSTR, PallSTR, MultSTR, MultTop, PultComb, MultComb)
                End If
            Catch ex As Exception

            End Try



            ' Shear ratio per combination is |V| over |VultLeft|; for example, V = 40 and VultLeft
            ' = −80 give 0.5. A zero capacity gives a ratio of 100 so the check reads as failed.
            For j = 0 To N
                LRES(j, 0) = Math.Abs(VultLeft)
                If LRES(j, 0) > 0 Then
                    LULT(j, 0) = Math.Abs(_LCnamesV(j)) / LRES(j, 0)
                Else
                    LULT(j, 0) = 100
                End If
            Next
            DetermineSlabSupportRatios(SP, iStage, _MmaxLeft_ULT, _MmaxRight_ULT, LULT, LRES, _FSTARmin, _FSTARmax)

            Dim StressRatio As Double = SP.StressCheckSTR(iStage)

            ' These ultimate capacities are stored before the safety factor is applied.
            SP.PultSTR(iStage) = PultSTR
            SP.Pult(iStage) = PultSTR
            SP.MxULT(iStage) = MultSTR
            SP.MxULTtop(iStage) = MultTop
            ' With FS_Envelope = 1.5, an ultimate PultSTR of 300 becomes an allowable 200; all the
            ' ratios below use these reduced values.
            If FS_Envelope <> 1 Then
                PultSTR *= 1 / FS_Envelope
                PallSTR *= 1 / FS_Envelope
                MultSTR *= 1 / FS_Envelope
                PultComb *= 1 / FS_Envelope
                MultComb *= 1 / FS_Envelope
            End If

            SP.PallSTR(iStage) = PultSTR
            SP.Pall(iStage) = PultSTR
            SP.MxALL(iStage) = MultSTR
            ' A negative (hogging) moment is checked against the top-face capacity instead of the
            ' bottom one.
            If M_STR < 0 Then SP.MxULT(iStage) = MultTop
            Dim RatioP As Double
            Try
                ' Non-negative axial load is checked against the value returned in the compression
                ' slot; negative load is checked against the tension value.
                If P_STR >= 0 Then
                    RatioP = P_STR / PultSTR
                Else
                    RatioP = P_STR / PallSTR
                End If
            Catch
                RatioP = 100
            End Try
            StressRatio = Math.Max(StressRatio, RatioP)

            Dim RatioM As Double
            Try
                RatioM = M_STR / SP.MxULT(iStage)
            Catch
                RatioM = 100
            End Try
            ' Dividing a Double by zero gives Infinity rather than an exception. When the axial
            ' ratio is infinite, it is replaced by the moment ratio only if that ratio already
            ' shows failure (≥ 1).
            If Double.IsInfinity(StressRatio) Then
                If RatioM >= 1 Then
                    StressRatio = RatioM
                End If
            Else
                StressRatio = Math.Max(StressRatio, RatioM)
            End If
            Dim RatioCOMB As Double
            Try
                ' Compares load and capacity by vector length. For example, P = 30 and M = 40 give
                ' 50; against PultComb 60 and MultComb 80 (length 100), the ratio is 0.5.
                RatioCOMB = Math.Sqrt(P_STR ^ 2 + M_STR ^ 2) / Math.Sqrt(PultComb ^ 2 + MultComb ^ 2)
            Catch
                RatioCOMB = 100
            End Try
            StressRatio = Math.Max(StressRatio, RatioCOMB)
            ' The stored ratio never drops below what earlier checks already put in for this
            ' stage.
            SP.StressCheckSTR(iStage) = Math.Max(StressRatio, SP.StressCheckSTR(iStage))
            SP.StressCheck(iStage) = SP.StressCheckSTR(iStage)
            SP.FS_ULT(iStage) = FS_Envelope
        End Sub
        ''' <summary>
        ''' Reads zero-load axial and moment capacities from the slab envelope, then, for an active
        ''' stage with any load, reads capacities at that load. Failed envelope reads fall back to
        ''' zero. The bottom moment is written to all four moment fields and the lower axial value
        ''' to all four axial fields.
        ''' </summary>
        Sub SlabAllowableMoments_STRChecksStage(ByRef MySP As Support, ByRef MySLB As ConcreteSection, ByRef iST As Integer, ByRef UseCombinedMethodB As Boolean)
            Dim Pmin As Double
            Dim PultCompAtMx As Double
            Dim Mtop As Double
            Dim Mbot As Double
            Try
                MOD_ConcreteSections.DetermineAllowableAxialLoadFromEnvelope(MySLB, Pmin, PultCompAtMx, 0, False)
            Catch ex As Exception

            End Try
            Try
                MOD_ConcreteSections.DetermineAllowableMomentsFromEnvelope(MySLB, Mbot, Mtop, 0, True)
            Catch ex As Exception

            End Try
            Try
                For index = 0 To MySP.IsActive.GetUpperBound(0)

                    Dim MprevTOP As Double = Mtop
                    Dim MprevBOT As Double = Mbot
                    Dim PEnvMin As Double = Pmin
                    Dim PEnvMax As Double = Pmin

                    ' An inactive stage or one with no load keeps the zero-load envelope values.
                    If (Not MySP.IsActive(iST) = True) OrElse (MySP.Fx(iST) = 0 And MySP.M(iST) = 0) Then GoTo SKIPCOMB
                    ' The separate method reads moment capacity at the actual axial force and
                    ' axial capacity at the actual moment. The combined method reads both where
                    ' the load vector crosses the envelope.
                    If Not UseCombinedMethodB Then
                        Try
                            MOD_ConcreteSections.DetermineAllowableMomentsFromEnvelope(MySLB, MprevBOT, MprevTOP, MySP.Fx(iST), True)
                        Catch ex As Exception
                            MprevTOP = 0
                            MprevBOT = 0
                        End Try
                        Try
                            MOD_ConcreteSections.DetermineAllowableAxialLoadFromEnvelope(MySLB, PEnvMax, PEnvMin, MySP.M(iST), True)
                            Exit Try
                        Catch ex As Exception
                            PEnvMax = 0
                            PEnvMin = 0
                        End Try
                    Else
                        Try
                            MOD_ConcreteSections.DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(MySLB, PEnvMin, MprevBOT, PEnvMax, MprevTOP, MySP.M(iST), MySP.Fx(iST), True)
                        Catch ex As Exception
                            MprevTOP = 0
                            MprevBOT = 0
                            PEnvMax = 0
                            PEnvMin = 0
                        End Try
                    End If
SKIPCOMB:
                    MySP.MxALL(iST) = MprevBOT
                    MySP.MxULT(iST) = MprevBOT
                    MySP.MyALL(iST) = MprevBOT
                    MySP.MyULT(iST) = MprevBOT
                    MySP.Pall(iST) = PEnvMin
                    MySP.PallSTR(iST) = PEnvMin
                    MySP.Pult(iST) = PEnvMin
                    MySP.PultSTR(iST) = PEnvMin

                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Returns envelope capacities for one load point (Paxial, MXcurrent): axial limits at that
        ''' moment, and bottom/top moment limits at that axial force. Each falls back to zero-load
        ''' values when both loads are zero, and to 0 when an envelope read throws. PultComb and
        ''' MultComb are written only when ExamineCombinedMethodB is set; otherwise the caller's
        ''' values are left unchanged.
        ''' </summary>
        Sub SlabAllowableMoments_STRChecksStage(ByRef MySLB As ConcreteSection, ByRef ExamineCombinedMethodB As Boolean, ByRef Paxial As Double, ByRef MXcurrent As Double,
                                                ByRef PultCompAtMx As Double, ByRef PultTensionAtMx As Double, ByRef MxUltBotAtP As Double, ByRef MxUltTopAtP As Double,
                                                ByRef PultComb As Double, ByRef MultComb As Double)
            Dim Pmin As Double
            Dim Pmax As Double
            Dim MultTopEnvelope As Double
            Dim MultBotEnvelope As Double
            Dim PultCompAtMx_Interaction As Double
            Dim PultTension_Interaction As Double
            Dim MultTopLoadVector As Double
            Dim MultBotLoadVector As Double
            Dim PultCombMin As Double
            Dim PultCombMax As Double
            Dim MultCombTop As Double
            Dim MultCombBot As Double
            'Determine largest allowable compression force:

            Try
                DetermineAllowableAxialLoadFromEnvelope(MySLB, Pmin, Pmax, 0, False)
            Catch ex As Exception

            End Try
            Try
                DetermineAllowableMomentsFromEnvelope(MySLB, MultBotEnvelope, MultTopEnvelope, 0, False)
            Catch ex As Exception
            End Try
            MultTopLoadVector = MultTopEnvelope : MultBotLoadVector = MultBotEnvelope
            PultTension_Interaction = Pmin : PultCompAtMx_Interaction = Pmin
            If (Paxial <> 0) Or (MXcurrent <> 0) Then
                Try
                    DetermineAllowableMomentsFromEnvelope(MySLB, MultBotLoadVector, MultTopLoadVector, Paxial, False)
                Catch ex As Exception
                    MultTopLoadVector = 0 : MultBotLoadVector = 0
                End Try
                Try
                    DetermineAllowableAxialLoadFromEnvelope(MySLB, PultCompAtMx_Interaction, PultTension_Interaction, MXcurrent, False)
                Catch ex As Exception
                    PultCompAtMx_Interaction = 0 : PultTension_Interaction = 0
                End Try
            End If

            If ExamineCombinedMethodB Then
                MultCombBot = MultBotEnvelope : PultCombMin = Pmin
                MultCombTop = MultTopEnvelope : PultCombMax = Pmax
                ' The load-vector intersection is computed only for non-zero axial load. A pure
                ' moment keeps the zero-load envelope values as the combined capacities.
                If Paxial <> 0 Then
                    Try
                        DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(MySLB, PultCombMin, MultCombBot, PultCombMax, MultCombTop, MXcurrent, Paxial, False)
                    Catch ex As Exception

                    End Try
                End If
            End If

            PultCompAtMx = PultCompAtMx_Interaction
            PultTensionAtMx = PultTension_Interaction
            MxUltBotAtP = MultBotLoadVector : MxUltTopAtP = MultTopLoadVector

            If ExamineCombinedMethodB Then
                PultComb = PultCombMin
                MultComb = MultCombBot

            End If

        End Sub

    End Class


End Module

''' <summary>
''' Holds the result records for a helical or driven pile analysis and the class that gathers them
''' by stage. Redim_ResultsNstages sizes every per-stage array to the stage count, and
''' RedimStressPoint does the same for each stage's per-point arrays. The analysis fills those
''' arrays. DetermineCriticalLoadsAndStages, the UpdateLateral* routines and
''' SetMaxMinValuesFromAllStages then reduce them to governing values. The Generate*Table routines
''' turn them into two-dimensional string grids with two header rows and one row per stage, point or
''' depth. The module-level Copy* routines duplicate stress points and P-y data element by element,
''' so a copy shares no result arrays with its source.
''' </summary>
Module MOD_HelicalPileResults

    ''' <summary>
    ''' Settlement-criterion results for one stage. The array members are indexed by criterion:
    ''' Redim_ResultsNstages sizes them from PileSettlementCriteria, and
    ''' GenerateSummaryTablePYcriteria reads them with the criterion index j.
    ''' </summary>
    Public Structure PYresponseList
        Dim PY() As PYresponse
        Dim HasPult() As Boolean
        Dim Pult() As Double
        Dim yUlt() As Double
        Dim Pall() As Double
        Dim yAll() As Double

        ''' <summary>
        ''' Scalar values used by GenerateSummaryPYresponse. A stage's row is filled only when
        ''' PultGEO is positive, and the whole table is built only when some stage has a positive
        ''' PallGEO.
        ''' </summary>
        Dim PallGEO As Double
        Dim yALLGEO As Double
        Dim PultGEO As Double
        Dim yUltGEO As Double
    End Structure
    ''' <summary>
    ''' A load-displacement curve kept as two parallel arrays with the same index. Lookups such as
    ''' FindForceAtY and ReturnPatY use y as the abscissa and P as the ordinate.
    ''' </summary>
    Structure PYresponse
        ''' <summary>
        ''' P(i) pairs with y(i). CopyPYresponseAndMultY replaces the pair with a two-point curve
        ''' when every P is zero.
        ''' </summary>
        Dim P() As Double
        Dim y() As Double
        Dim POS As Double
        Dim Name As String
    End Structure
    ''' <summary>
    ''' Lateral push-over results for one stage in one direction. LateralPY holds the x-x direction
    ''' and LateralPY_YY the y-y direction, with one such record per stage.
    ''' </summary>
    Structure LateralPileStagePYresults
        ''' <summary>
        ''' One entry per assumed head displacement. Redim_LateralStageResults sizes it to match
        ''' LateralAssume.DX, and it stays Nothing when that array is absent.
        ''' </summary>
        Dim PY() As LateralPilePushOverResult
        Dim DXisReported As Boolean
        Dim DXreport As Double
        Dim Mreport As Double
        Dim FXreport As Double
    End Structure
    ''' <summary>
    ''' For the y-y direction the same fields are reused: DX holds the y displacement and Fx the y
    ''' force, as UpdateLateralCriticalDY shows.
    ''' </summary>
    Structure LateralPilePushOverResult
        Dim DX As Double
        Dim M As Double
        Dim Fx As Double
    End Structure

    Structure LateralPYmult
        Dim D As Double
        Dim P As Double
        Dim y As Double
    End Structure

    Public Structure FootingPileSummary
        Dim Vxmax As Double
        Dim Vymax As Double
        Dim Mxmax As Double
        Dim Mymax As Double
        Dim MxMaxCap As Double
        Dim MyMaxCap As Double
        Dim Dxmax As Double
        Dim Dymax As Double

        Dim Dzmax As Double
        Dim Dzmin As Double

        Dim Pmin As Double
        Dim Pmax As Double
        Dim Mmax As Double
        Dim Vmax As Double
        Dim Dmax As Double

        Dim MmaxCAP As Double

        Dim Cap_MmaxXX As Double
        Dim Cap_MmaxYY As Double
        Dim Cap_MminXX As Double
        Dim Cap_MminYY As Double
        Dim Cap_VminXX As Double
        Dim Cap_VminYY As Double
        Dim Cap_VmaxXX As Double
        Dim Cap_VmaxYY As Double
        Dim Cap_DxMax As Double
        Dim Cap_DxMin As Double
        Dim Cap_DyMax As Double
        Dim Cap_DyMin As Double
        Dim Cap_DzMax As Double
        Dim Cap_DzMin As Double
        Dim Cap_Dmax As Double

        Dim Cap_RGEO_DES As Double
        Dim CAP_RGEO_ULT As Double
        Dim Cap_RGEO_DES_TENS As Double
        Dim Cap_RGEO_ULT_TENS As Double
        Dim Cap_RDES_COMP As Double
        Dim Cap_RDES_TENS As Double
        Dim Cap_RULT_COMP As Double
        Dim Cap_RULT_TENS As Double

        Dim Freactions As Double

    End Structure

    ''' <summary>
    ''' Results at one pile node. Fields with TOP and BOT give values at the two ends of the node's
    ''' segment. XX and YY are the two bending planes. The _COMB fields and DxMax are the plan
    ''' resultants that SetCombinedStressPointResults derives from XX and YY.
    ''' </summary>
    Public Structure PYpileResult
        ''' <summary>
        ''' The moment fields are scaled by AmplifyPYStressResult, and SetMaxMinValuesFromAllStages
        ''' rounds them to three decimals when every combined moment is below 0.000005.
        ''' </summary>
        Dim MTOP_XX As Double
        Dim MBOT_XX As Double
        Dim VTOP_XX As Double
        Dim VBOT_XX As Double
        Dim MTOP_YY As Double
        Dim MBOT_YY As Double
        Dim VTOP_YY As Double
        Dim VBOT_YY As Double
        Dim MTOP_XX_global As Double
        Dim MBOT_XX_global As Double
        Dim VTOP_XX_global As Double
        Dim VBOT_XX_global As Double
        Dim MTOP_YY_global As Double
        Dim MBOT_YY_global As Double
        Dim VTOP_YY_global As Double
        Dim VBOT_YY_global As Double
        ''' <summary>
        ''' Derived values, each equal to Sqrt(XX^2 + YY^2). For example, MTOP_XX = 3 and MTOP_YY =
        ''' 4 give MTOP_COMB = 5.
        ''' </summary>
        Dim MTOP_COMB As Double
        Dim MBOT_COMB As Double
        Dim VTOP_COMB As Double
        Dim VBOT_COMB As Double
        Dim DX As Double
        Dim DY As Double
        Dim DZ As Double
        ''' <summary>
        ''' Plan displacement resultant Sqrt(DX^2 + DY^2), filled by SetCombinedStressPointResults.
        ''' </summary>
        Dim DxMax As Double
        ''' <summary>
        ''' Per-mode displacement arrays. CopyPYpileResult clones them so that a copy does not share
        ''' them with its source.
        ''' </summary>
        Dim DxEigen() As Double
        Dim DyEigen() As Double
        Dim DzEigen() As Double
        Dim RX As Double
        Dim RY As Double
        Dim RZ As Double
        Dim HReaction_XX As Double
        Dim HReaction_YY As Double
        Dim HReaction_XX_global As Double
        Dim HReaction_YY_global As Double
        Dim HReaction_COMB As Double
        Dim FReaction_XX As Double
        Dim FReaction_YY As Double
        Dim SECTION_TYPE As Integer
        Dim Paxial As Double
        Dim PaxialBot As Double
        ''' <summary>
        ''' GetMcapAtDepth returns McapXX from the first node at or beyond the requested distance.
        ''' </summary>
        Dim McapXX As Double
        Dim McapYY As Double
        Dim VcapTOP As Double
        Dim VcapBOT As Double
        Dim VcapTOPYY As Double
        Dim VcapBOTYY As Double
        ''' <summary>
        ''' GetVcapAtDepth returns VcapXX in the same way.
        ''' </summary>
        Dim VcapXX As Double
        Dim VcapYY As Double
        Dim Pcap As Double
        Dim StressCheck As Double
        Dim StressCheckP As Double
        Dim StressCheckM As Double
        Dim StressCheckV As Double
        ''' <summary>
        ''' GenerateLateralAnalysisPointResultsTable multiplies EI by ConvLD squared before showing
        ''' it.
        ''' </summary>
        Dim EI As Double
        Dim THETA As Double
        Dim Fradial As Double
        Dim FradialCAP As Double
    End Structure

    ''' <summary>
    ''' Per-stage profile along the pile. Every array member is indexed by point number, from the
    ''' first point along the pile, and RedimStressPoint sizes most of them to the same upper bound.
    ''' </summary>
    Public Structure StressPoint
        ''' <summary>
        ''' Z, X and Y are the point coordinates. FindPointIndexFromTop measures the straight-line
        ''' distance from point 0 using all three, while GetMcapAtDepth and GetVcapAtDepth use only
        ''' X and Z.
        ''' </summary>
        Dim Z() As Double
        Dim X() As Double
        Dim Y() As Double
        Dim SVeff() As Double
        Dim SHeff() As Double
        Dim KhLat() As Double
        Dim SVtot() As Double
        Dim U() As Double
        Dim fr() As Double
        Dim q() As Double
        Dim c() As Double
        Dim tf_shaft() As Double
        Dim tf_down() As Double
        Dim PdownDrag() As Double
        Dim dyGlobal() As Double
        Dim tf_shaftForTorque() As Double
        ''' <summary>
        ''' RedimStressPoint keeps existing values here with ReDim Preserve.
        ''' GenerateLateralAnalysisPointResultsTable divides by it to show spring pressure.
        ''' </summary>
        Dim D_Shaft() As Double
        Dim D_FINS() As Double
        Dim tf_cylinder() As Double
        Dim D_Cylinder() As Double
        Dim xWidth() As Double
        Dim yWidth() As Double
        ''' <summary>
        ''' Its upper bound sets the row count of the stress-point tables. When it is Nothing those
        ''' tables hold headers only.
        ''' </summary>
        Dim SL() As Soil
        Dim OCR() As Double
        ''' <summary>
        ''' One node result per point. The aggregate Get* functions in HelicalPileResults return 0
        ''' for a stage whose array is Nothing.
        ''' </summary>
        Dim PYpileRES() As PYpileResult
        ''' <summary>
        ''' A list of node-result arrays. CopyPYpileResult copies each array in turn.
        ''' </summary>
        Dim PYpileRESDyn As List(Of PYpileResult())
        Dim AxialSpring() As PYresponse
        Dim AxialSpringTension() As PYresponse
        Dim PYpileSTR As List(Of PYresponse)
        Dim MySurfaceAng() As Double
        Dim KaLat() As Double
        Dim KpLat() As Double
        Dim N60() As Double
        Dim N60_NotDepthCorrected() As Double
        Dim Nspt() As Double
        Dim N10() As Double
        Dim MyXML() As MOD_XmlResults.MyXML_Result
        Dim Vpile() As Double
        Dim Omega() As Double
        Dim NHsectionID() As Integer
        Dim percentageL() As Double
        Dim Lid() As Integer
        Dim PER() As Double
        Dim HasExternalCasing() As Boolean
        Dim PYpileRES3D() As PYpileResult
        Dim Vxmax As Double
        Dim Vymax As Double
        Dim Mxmax As Double
        Dim Mymax As Double
        Dim Dxmax As Double
        Dim Dymax As Double
        Dim DzMax As Double
        Dim DzMin As Double
        Dim X3D() As Double
        Dim Y3D() As Double
        Dim Z3D() As Double
        Dim dz_soil() As Double
        Dim uWaveX() As Double
        Dim uWaveY() As Double
        Dim uFlowX() As Double
        Dim uFlowY() As Double
        Dim FRADIAL() As PYresponse
    End Structure

    ''' <summary>
    ''' Results of one pile across all construction or load stages. The upper bound of IsActive is
    ''' taken as the last stage index by every stage loop here, so all per-stage arrays must be
    ''' sized together through Redim_ResultsNstages before the analysis writes into them.
    ''' </summary>
    Public Class HelicalPileResults

        Public Fx() As Double
        Public FxTension() As Double
        Public LoadVx() As Double
        Public LoadVy() As Double
        Public LoadMxx() As Double
        Public LoadMyy() As Double
        ''' <summary>
        ''' Upper bound of this array defines the stage count for the loops below.
        ''' Redim_ResultsNstages can keep its values while the other arrays are cleared.
        ''' </summary>
        Public IsActive() As Boolean
        ''' <summary>
        ''' The plotting routines skip a stage unless both this flag and IsActive are True.
        ''' </summary>
        Public ResultsExist() As Boolean
        Public Flat() As Double
        Public M() As Double
        Public MxALL() As Double
        Public MxULT() As Double
        Public MyALL() As Double
        Public MyULT() As Double

        ''' <summary>
        ''' Per-stage utilisation ratios. A value of 1 or more sets CalculationState to 2 in
        ''' DetermineCriticalLoadsAndStages, and SupportStressColor maps them to a colour.
        ''' </summary>
        Public StressCheck() As Double
        Public StressCheckGEO() As Double
        Public StressCheckGEOcomp() As Double
        Public StressCheckGEOtension() As Double
        Public StressCheckSTR() As Double
        Public StressCheckSTRcomp() As Double
        Public StressCheckSTRtension() As Double
        ''' <summary>
        ''' Scalar maxima chosen by SupportStressColor when its StressResultB argument is 1, while
        ''' the *Global fields below are used when it is 2.
        ''' </summary>
        Public StressCheckMax As Double
        Public StressCheckMaxSTR As Double
        Public StressCheckMaxGEO As Double
        Public StressCheckMaxGEOcomp As Double
        Public StressCheckMaxGEOtension As Double

        Public Pall() As Double 'pile capacity
        Public Pult() As Double 'pile capacity
        Public PallSTR() As Double 'pile capacity
        Public PallGEO() As Double 'pile capacity
        Public PultSTR() As Double 'pile capacity
        Public PultGEO() As Double 'pile capacity
        Public PallGEOtension() As Double 'pile capacity
        Public PultGEOtension() As Double 'pile capacity
        Public PallSTRtension() As Double 'pile capacity
        Public PultSTRtension() As Double 'pile capacity
        Public PallTension() As Double 'pile capacity
        Public PultTension() As Double 'pile capacity

        ''' <summary>
        ''' Set by DetermineCriticalLoadsAndStages as the largest of the compression ratio, tension
        ''' ratio and StressCheckMaxSTR. SetMaxMinValuesFromAllStages only raises it further.
        ''' </summary>
        Public STRmax As Double
        Public Rmax As Double
        Public Rmin As Double
        Public RmaxGlobal As Double
        Public RminGlobal As Double
        Public StressCheckMaxGlobal As Double
        Public StressCheckMaxSTRGlobal As Double
        Public StressCheckMaxGEOGlobal As Double
        ''' <summary>
        ''' Stage indices for governing checks. They are not assigned anywhere in this class.
        ''' </summary>
        Public iSTmaxCHK As Integer
        Public iSTmaxSTR As Integer
        Public iSTmaxGEO As Integer
        Public iSTmaxGEOtension As Integer
        Public iSTmaxGEOcomp As Integer

        Public FS_ULT() As Double
        Public FS_GEO() As Double
        Public CapGEOcalc() As String
        Public CapSTRcalc() As String
        Public Tsteel() As Double
        Public Tprotection() As Double
        Public TlossProtect() As Double
        Public TlossSteel() As Double
        Public MyPlates() As MOD_Helical.HelicPlateResults
        Public StressPoints() As StressPoint
        Public FXshaftGEO() As Double
        Public FXshaftTensionGEO() As Double

        Public FXshaftGEO_ULT() As Double
        Public FXcylinderGEO() As Double
        Public FXcylinderGEO_Tension() As Double

        Public FXcylinderGEO_ULT() As Double
        Public FXindividualPlate() As Double
        Public FXindividualPlate_ULT() As Double
        Public FXindividualPlateTension() As Double
        Public FXindividualPlateTension_ULT() As Double

        Public FXcylinderMethod() As Double
        Public FXcylinderMethod_ULT() As Double
        Public FXcylinderMethod_Tension() As Double
        Public FXcylinderMethod_Tension_ULT() As Double
        ''' <summary>
        ''' Created anew and resized to the stage count by Redim_ResultsNstages. CopyStageResults
        ''' forwards to its own CopyStageResults.
        ''' </summary>
        Public MyTipPlate As New MOD_Helical.HelicPlateResults
        Public FXshaftCylinderGEO() As Double
        Public FXshaftCylinderGEO_ULT() As Double
        Public FXshaftCylinderGEOtension() As Double
        Public Lunbraced() As Double

        ''' <summary>
        ''' Capacity against depth, kept parallel to Zdepth. RedimPreserveDepthResults grows all
        ''' five together and EraseDepthResults clears them together.
        ''' </summary>
        Public FdepthCOMP() As Double
        Public FdepthTEN() As Double
        Public FdepthCOMP_ULT() As Double
        Public FdepthTEN_ULT() As Double
        Public Zdepth() As Double
        Public PYresponse() As PYresponse
        ''' <summary>
        ''' One settlement-criteria record per stage, with inner arrays sized per criterion.
        ''' </summary>
        Public PYcriteria() As PYresponseList

        ''' <summary>
        ''' When False, GenerateTorqueInstallationTable writes headers only and ignores Ztorque.
        ''' </summary>
        Public TorqueIsCalculated As Boolean
        Public Ztorque() As Double
        Public TtorqueCalc() As Double
        Public TorqueRequired As Double
        Public MyXML() As MOD_XmlResults.MyXML_Result
        ''' <summary>
        ''' The y-y counterparts are kept in LateralPY_YY, and the critical values for each
        ''' direction in LateralCritical and LateralCritical_YY.
        ''' </summary>
        Public LateralPY() As LateralPileStagePYresults 'XX or TR
        Public LateralPY_YY() As LateralPileStagePYresults 'YY
        ''' <summary>
        ''' Governing lateral values across stages, chosen by the UpdateLateralCritical* and
        ''' UpdateLateralReported* routines. LateralCritical_COMB takes each resultant maximum on
        ''' its own.
        ''' </summary>
        Public LateralCritical As LateralPilePushOverResult 'XX or TR
        Public LateralCritical_YY As LateralPilePushOverResult 'YY
        Public LateralCritical_COMB As LateralPilePushOverResult 'combined
        ''' <summary>
        ''' Set by DetermineCriticalLoadsAndStages from the stage with the highest geotechnical
        ''' compression or tension ratio.
        ''' </summary>
        Public FmaxComp As Double
        Public RmaxComp As Double
        Public FmaxTension As Double
        Public RmaxTension As Double
        Public RATmaxTension As Double
        Public RATmaxCompression As Double
        Public iCritComp As Integer
        Public iCritTen As Integer

        ''' <summary>
        ''' DetermineCriticalLoadsAndStages resets this to -1 and YmaxComp_PY to 0.
        ''' </summary>
        Public RmaxComp_PY As Double
        Public YmaxComp_PY As Double
        Public RallComp_PY As Double
        Public YallComp_PY As Double

        ''' <summary>
        ''' 1 when STRmax is below 1, 2 when it is at least 1, both set in
        ''' DetermineCriticalLoadsAndStages.
        ''' </summary>
        Public CalculationState As Integer

        ''' <summary>
        ''' Redim_ResultsNstages replaces all four objects with new instances, which discards any
        ''' group data from an earlier run.
        ''' </summary>
        Public Px_Group As New PYred
        Public Py_Group As New PYred
        Public Pz_Group As New PYred
        Public Pz_Bearing_Group As New PYred

        Public soilMeshResults As New List(Of SoilmeshResults)
        Public PYlateralSprings() As PYresponse

        ''' <summary>
        ''' Whole-pile maxima over all stages, recomputed by SetMaxMinValuesFromAllStages. Each
        ''' starts at zero, so maxima are never negative and DzMin is never positive.
        ''' </summary>
        Public Vxmax As Double
        Public Vymax As Double
        Public VxyMAX As Double
        Public Mxmax As Double
        Public Mymax As Double
        Public McombMax As Double
        Public Dxmax As Double
        Public Dymax As Double
        Public DxyMAX As Double
        Public DzMax As Double
        Public DzMin As Double

        ''' <summary>
        ''' Adds one stage's lateral push-over curve to the picker, with displacement on the
        ''' horizontal axis and force on the vertical.
        ''' </summary>
        Public Sub UpdateCorrelationControlPYlateral(ByRef LatR As LateralPileStagePYresults, ByRef CVP_PY As correlationControl.CorrelationValuePicker, ByRef MyN As Integer)
            ' Stages without results are skipped before any curve is built.
            If Me.ResultsExist(MyN) = False Then Exit Sub

            Try
                ' A stage with no push-over points adds nothing. Any exception is swallowed, so
                ' the picker simply lacks that curve.
                If LatR.PY IsNot Nothing Then
                    Dim N As Integer = LatR.PY.GetUpperBound(0)
                    Dim Px(N) As Double
                    Dim Py(N) As Double
                    For i As Integer = 0 To N
                        Px(i) = LatR.PY(i).Fx
                        Py(i) = LatR.PY(i).DX
                    Next
                    ' GraphCurve receives the displacement array first and the force array second.
                    ' This matches the axis titles set by the all-stage variant.
                    Dim MyC As New correlationControl.GraphCurve("P-Dx (stage " & MyN & ")", Color.Black, Py, Px)
                    ' showPanel(False) is called after each addition, so the picker refreshes once
                    ' per curve.
                    CVP_PY.addCurve(MyC, True)
                    CVP_PY.showPanel(False)
                End If
            Catch ex As Exception
            End Try


        End Sub

        ''' <summary>
        ''' Plots the force-displacement push-over curve of every active stage with results, in the
        ''' y-y direction when OptShowYY is set and otherwise in x-x.
        ''' </summary>
        Public Sub UpdateCorrelationControlPYlateralAllStages(ByRef CVP_PY As correlationControl.CorrelationValuePicker, ByVal OptShowYY As Boolean)

            ' Marker counter shared by both direction branches. It cycles through symbols 1 to 11.
            Dim ni As Integer = 0
            ' The y-y branch sets its own axis titles and returns early, so the x-x titles below
            ' are never applied to a y-y plot.
            If OptShowYY Then
                CVP_PY.XAxisTitle = "Lateral displacement y-y (" & GeneralInfo.UnitD & ")"
                CVP_PY.YAxisTitle = "Lateral load Fy (" & GeneralInfo.UnitF & ")"

                ' Each stage is inside its own Try, so a failure on one stage does not stop the
                ' remaining stages from being plotted.
                For MyN As Integer = 0 To Me.IsActive.GetUpperBound(0)
                    If Me.ResultsExist(MyN) And Me.IsActive(MyN) Then
                        Try
                            If Me.LateralPY_YY(MyN).PY IsNot Nothing Then
                                Dim N As Integer = Me.LateralPY_YY(MyN).PY.GetUpperBound(0)
                                Dim Px(N) As Double
                                Dim Py(N) As Double
                                For i As Integer = 0 To N
                                    Px(i) = Me.LateralPY_YY(MyN).PY(i).Fx
                                    Py(i) = Me.LateralPY_YY(MyN).PY(i).DX
                                Next
                                ' The Fx field of the y-y record holds the y force, so the curve
                                ' is labelled P-Dy.
                                Dim MyC As New correlationControl.GraphCurve("P-Dy (stage " & MyN & ")", Color.Black, Py, Px)

                                ' Symbol numbering, worked: stages give 1, 2, ... 11. After 11 the
                                ' counter exceeds 10 and resets to 0, so the twelfth curve is 1
                                ' again.
                                ni += 1
                                MyC.Symbol = ni
                                CVP_PY.addCurve(MyC, True)
                                CVP_PY.showPanel(False)
                                If ni > 10 Then ni = 0
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
                ' Exit so that the x-x loop below does not also add curves to the same picker.
                Exit Sub
            End If

            CVP_PY.XAxisTitle = "Lateral displacement x-x (" & GeneralInfo.UnitD & ")"
            CVP_PY.YAxisTitle = "Lateral load Fx (" & GeneralInfo.UnitF & ")"

            For MyN As Integer = 0 To Me.IsActive.GetUpperBound(0)
                If Me.ResultsExist(MyN) And Me.IsActive(MyN) Then
                    Try
                        If Me.LateralPY(MyN).PY IsNot Nothing Then
                            Dim N As Integer = Me.LateralPY(MyN).PY.GetUpperBound(0)
                            Dim Px(N) As Double
                            Dim Py(N) As Double
                            For i As Integer = 0 To N
                                Px(i) = Me.LateralPY(MyN).PY(i).Fx
                                Py(i) = Me.LateralPY(MyN).PY(i).DX
                            Next
                            Dim MyC As New correlationControl.GraphCurve("P-Dx (stage " & MyN & ")", Color.Black, Py, Px)

                            ni += 1
                            MyC.Symbol = ni
                            CVP_PY.addCurve(MyC, True)
                            CVP_PY.showPanel(False)

                            If ni > 10 Then ni = 0
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same stage loop as the P-Dx variant, but the vertical values are the maximum moment M of
        ''' each push-over point instead of the force.
        ''' </summary>
        Public Sub UpdateCorrelationControlMYlateralAllStages(ByRef CVP_PY As correlationControl.CorrelationValuePicker, ByRef OptShowYY As Boolean)

            Dim ni As Integer = 0
            If OptShowYY Then
                CVP_PY.XAxisTitle = "Lateral displacement y-y (" & GeneralInfo.UnitD & ")"
                CVP_PY.YAxisTitle = "Maximum moment My (" & GeneralInfo.UnitM & ")"

                For MyN As Integer = 0 To Me.IsActive.GetUpperBound(0)
                    If Me.ResultsExist(MyN) And Me.IsActive(MyN) Then
                        Try
                            If Me.LateralPY_YY(MyN).PY IsNot Nothing Then
                                Dim N As Integer = Me.LateralPY_YY(MyN).PY.GetUpperBound(0)
                                Dim Px(N) As Double
                                Dim Py(N) As Double
                                For i As Integer = 0 To N
                                    ' Moment goes to the vertical axis and displacement to the
                                    ' horizontal axis, consistent with the titles set above.
                                    Px(i) = Me.LateralPY_YY(MyN).PY(i).M
                                    Py(i) = Me.LateralPY_YY(MyN).PY(i).DX
                                Next
                                ' Symbols follow the same 1 to 11 cycle as in
                                ' UpdateCorrelationControlPYlateralAllStages.
                                Dim MyC As New correlationControl.GraphCurve("M-Dy (stage " & MyN & ")", Color.Black, Py, Px)
                                ni += 1
                                MyC.Symbol = ni
                                CVP_PY.addCurve(MyC, True)
                                CVP_PY.showPanel(False)
                                If ni > 10 Then ni = 0
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
                Exit Sub
            End If

            CVP_PY.XAxisTitle = "Lateral displacement x-x (" & GeneralInfo.UnitD & ")"
            CVP_PY.YAxisTitle = "Maximum moment Mx (" & GeneralInfo.UnitM & ")"

            For MyN As Integer = 0 To Me.IsActive.GetUpperBound(0)
                If Me.ResultsExist(MyN) And Me.IsActive(MyN) Then
                    Try
                        If Me.LateralPY(MyN).PY IsNot Nothing Then
                            Dim N As Integer = Me.LateralPY(MyN).PY.GetUpperBound(0)
                            Dim Px(N) As Double
                            Dim Py(N) As Double
                            For i As Integer = 0 To N
                                Px(i) = Me.LateralPY(MyN).PY(i).M
                                Py(i) = Me.LateralPY(MyN).PY(i).DX
                            Next
                            Dim MyC As New correlationControl.GraphCurve("M-Dx (stage " & MyN & ")", Color.Black, Py, Px)
                            ni += 1
                            MyC.Symbol = ni
                            CVP_PY.addCurve(MyC, True)
                            CVP_PY.showPanel(False)
                            If ni > 10 Then ni = 0
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next
        End Sub
        ''' <summary>
        ''' Plots moment against lateral force for each active stage, which shows how the pile
        ''' moment grows with the applied load.
        ''' </summary>
        Public Sub UpdateCorrelationControlPMlateralAllStages(ByRef CVP_PY As correlationControl.CorrelationValuePicker, ByRef OptShowYY As Boolean)

            Dim ni As Integer = 0
            If OptShowYY Then
                CVP_PY.XAxisTitle = "Lateral load Fy (" & GeneralInfo.UnitF & ")"
                CVP_PY.YAxisTitle = "Max. moment My (" & GeneralInfo.UnitM & ")"

                For MyN As Integer = 0 To Me.IsActive.GetUpperBound(0)
                    If Me.ResultsExist(MyN) And Me.IsActive(MyN) Then
                        Try
                            If Me.LateralPY_YY(MyN).PY IsNot Nothing Then
                                Dim N As Integer = Me.LateralPY_YY(MyN).PY.GetUpperBound(0)
                                Dim Px(N) As Double
                                Dim Py(N) As Double
                                For i As Integer = 0 To N
                                    ' Here Px holds moments and Py holds forces. Because
                                    ' GraphCurve receives Py first, force lies on the horizontal
                                    ' axis, as the titles require.
                                    Px(i) = Me.LateralPY_YY(MyN).PY(i).M
                                    Py(i) = Me.LateralPY_YY(MyN).PY(i).Fx
                                Next
                                ' The curve name carries the stage index MyN, not the stage name.
                                Dim MyC As New correlationControl.GraphCurve("Py-My (stage " & MyN & ")", Color.Black, Py, Px)

                                ni += 1
                                MyC.Symbol = ni
                                CVP_PY.addCurve(MyC, True)
                                CVP_PY.showPanel(False)
                                If ni > 10 Then ni = 0
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
                Exit Sub
            End If
            CVP_PY.XAxisTitle = "Lateral load Fx (" & GeneralInfo.UnitF & ")"
            CVP_PY.YAxisTitle = "Max. moment Mx (" & GeneralInfo.UnitM & ")"

            For MyN As Integer = 0 To Me.IsActive.GetUpperBound(0)
                If Me.ResultsExist(MyN) And Me.IsActive(MyN) Then
                    Try
                        If Me.LateralPY(MyN).PY IsNot Nothing Then
                            Dim N As Integer = Me.LateralPY(MyN).PY.GetUpperBound(0)
                            Dim Px(N) As Double
                            Dim Py(N) As Double
                            For i As Integer = 0 To N
                                Px(i) = Me.LateralPY(MyN).PY(i).M
                                Py(i) = Me.LateralPY(MyN).PY(i).Fx
                            Next
                            Dim MyC As New correlationControl.GraphCurve("Px-Mx (stage " & MyN & ")", Color.Black, Py, Px)
                            ni += 1
                            MyC.Symbol = ni
                            CVP_PY.addCurve(MyC, True)
                            CVP_PY.showPanel(False)
                            If ni > 10 Then ni = 0
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next
        End Sub
        ''' <summary>
        ''' Sizes every per-stage array to nST, which is an upper bound, so nST = 3 gives four
        ''' stages 0 to 3. All previous stage values are discarded except IsActive when
        ''' RedimPreserveActive is True.
        ''' </summary>
        Public Sub Redim_ResultsNstages(ByVal nST As Integer, ByVal RedimPreserveActive As Boolean, ByRef nPlates As Integer)
            Dim ST As Integer = nST
            ' Keeping IsActive lets stage activation flags survive a change in stage count.
            If RedimPreserveActive Then
                ReDim Preserve Me.IsActive(nST)
            Else
                ReDim Me.IsActive(nST)
            End If


            ' Plain ReDim clears values, so this must run before the analysis fills results and
            ' never between analysis and reporting.
            ReDim Me.MxALL(ST)
            ReDim Me.MxULT(ST)
            ReDim Me.MyALL(ST)
            ReDim Me.MyULT(ST)
            ReDim Me.Fx(ST)
            ReDim Me.FxTension(ST)
            ReDim Me.LoadVx(ST)
            ReDim Me.LoadVy(ST)
            ReDim Me.LoadMxx(ST)
            ReDim Me.LoadMyy(ST)
            ReDim Me.M(ST)
            ReDim Me.Flat(ST)
            ReDim Me.FS_ULT(ST)
            ReDim Me.FS_GEO(ST)
            ReDim Me.Pall(ST)
            ReDim Me.Pult(ST)
            ReDim Me.PallSTR(ST)
            ReDim Me.PallGEO(ST)
            ReDim Me.PallGEOtension(ST)
            ReDim Me.PultSTR(ST)
            ReDim Me.PultGEO(ST)
            ReDim Me.PultGEOtension(ST)

            ReDim Me.PallGEO(ST)
            ReDim Me.PultSTR(ST)
            ReDim Me.PultSTRtension(ST)
            ReDim Me.PallSTRtension(ST)
            ReDim Me.PallTension(ST)
            ReDim Me.PultTension(ST)

            ReDim Me.ResultsExist(ST)
            ReDim Me.StressCheckGEO(ST)
            ReDim Me.StressCheckGEOcomp(ST)
            ReDim Me.StressCheckGEOtension(ST)
            ReDim Me.StressCheckSTR(ST)
            ReDim Me.StressCheckSTRcomp(ST)
            ReDim Me.StressCheckSTRtension(ST)

            ReDim Me.StressCheck(ST)
            ReDim Me.StressCheckGEO(ST)
            ReDim Me.CapSTRcalc(ST)
            ReDim Me.CapGEOcalc(ST)
            ReDim Me.Tsteel(ST)
            ReDim Me.Tprotection(ST)
            ReDim Me.TlossSteel(ST)
            ReDim Me.TlossProtect(ST)

            ReDim Me.StressPoints(ST)

            ReDim Me.FXshaftGEO(ST)
            ReDim Me.FXshaftTensionGEO(ST)
            ReDim Me.FXshaftGEO_ULT(ST)
            ReDim Me.FXcylinderGEO(ST)
            ReDim Me.FXcylinderGEO_Tension(ST)
            ReDim Me.FXcylinderGEO_ULT(ST)
            ReDim Me.FXindividualPlate(ST)
            ReDim Me.FXindividualPlate_ULT(ST)
            ReDim Me.FXindividualPlateTension(ST)
            ReDim Me.FXindividualPlateTension_ULT(ST)
            ReDim Me.FXcylinderMethod(ST)
            ReDim Me.FXcylinderMethod_ULT(ST)
            ReDim Me.FXcylinderMethod_Tension(ST)
            ReDim Me.FXcylinderMethod_Tension_ULT(ST)
            ReDim Me.FXshaftCylinderGEO(ST)
            ReDim Me.FXshaftCylinderGEO_ULT(ST)
            ReDim Me.FXshaftCylinderGEOtension(ST)
            ReDim Me.Lunbraced(ST)


            ReDim Me.PYresponse(ST)

            ' MyXML holds class instances, so each slot is created explicitly. Otherwise
            ' CopyStageResults and later writers would meet Nothing entries.
            ReDim Me.MyXML(ST)
            For i As Integer = 0 To ST
                Me.MyXML(i) = New MOD_XmlResults.MyXML_Result
            Next

            ' A fresh tip-plate object is sized to the same stage count as these arrays.
            Me.MyTipPlate = New MOD_Helical.HelicPlateResults
            Me.MyTipPlate.RedimStages(ST)

            ' A negative plate count leaves MyPlates as it was. Otherwise one result object per
            ' plate is created, each sized to the stage count.
            If nPlates >= 0 Then
                ReDim Me.MyPlates(nPlates)
                For i As Integer = 0 To nPlates
                    Me.MyPlates(i) = New MOD_Helical.HelicPlateResults
                    Me.MyPlates(i).RedimStages(ST)
                Next
            End If

            ' PYcriteria, LateralPY and LateralPY_YY are re-created empty per stage. The lateral
            ' PY arrays are sized later by Redim_LateralStageResults.
            ReDim Me.PYcriteria(ST)
            ReDim Me.LateralPY(ST)
            ReDim Me.LateralPY_YY(ST)


            ' Each stage's criteria arrays get one slot per entry of PileSettlementCriteria. When
            ' that array is Nothing they stay Nothing, and GenerateSummaryTablePYcriteria would
            ' then have nothing to index.
            For i As Integer = 0 To ST
                Me.PYcriteria(i).PY = Nothing
                If PileSettlementCriteria IsNot Nothing Then
                    Dim N As Integer = PileSettlementCriteria.GetUpperBound(0)
                    ReDim Me.PYcriteria(i).PY(N)
                    ReDim Me.PYcriteria(i).Pall(N)
                    ReDim Me.PYcriteria(i).Pult(N)
                    ReDim Me.PYcriteria(i).HasPult(N)
                    ReDim Me.PYcriteria(i).yAll(N)
                    ReDim Me.PYcriteria(i).yUlt(N)
                End If
            Next
            ' Group reduction objects are reset so results from a previous stage layout are not
            ' reused.
            Me.Pz_Group = New PYred

            Me.Py_Group = New PYred
            Me.Px_Group = New PYred

            Me.Pz_Bearing_Group = New PYred
        End Sub

        ''' <summary>
        ''' Allocates one push-over result per assumed displacement in H.LateralAssume.DX. For
        ''' example, five displacements give PY(0..4). With no displacements, PY stays Nothing and
        ''' the plotting and table routines skip it.
        ''' </summary>
        Public Sub Redim_LateralStageResults(ByRef LYres As LateralPileStagePYresults, ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            LYres.PY = Nothing
            If H.LateralAssume.DX IsNot Nothing Then
                Dim N1 As Integer = H.LateralAssume.DX.GetUpperBound(0)
                ReDim LYres.PY(N1)
            End If
        End Sub

        ''' <summary>
        ''' Applies RedimStressPoint to every stage's stress point. A Nothing array is ignored.
        ''' </summary>
        Public Sub RedimStressPoints(ByRef L() As StressPoint, ByRef nF As Integer)
            If L Is Nothing Then Exit Sub
            For i As Integer = 0 To L.GetUpperBound(0)
                RedimStressPoint(L(i), nF)
            Next
        End Sub

        ''' <summary>
        ''' Sizes the per-point arrays of one stress point to nF. This clears them, except D_Shaft
        ''' and D_Cylinder, which are preserved so diameters assigned earlier survive a resize.
        ''' Members not listed here keep their current size.
        ''' </summary>
        Public Sub RedimStressPoint(ByRef STRP As StressPoint, ByRef nF As Integer)
            ReDim STRP.c(nF)
            ReDim STRP.X(nF)
            ReDim STRP.Y(nF)
            ReDim STRP.Z(nF)
            ReDim STRP.Vpile(nF)
            ReDim STRP.Omega(nF)
            ReDim STRP.NHsectionID(nF)
            ReDim STRP.percentageL(nF)
            ReDim STRP.Lid(nF)
            ReDim STRP.PER(nF)
            ReDim STRP.SHeff(nF)
            ReDim STRP.SVeff(nF)
            ReDim STRP.SVtot(nF)
            ReDim STRP.fr(nF)
            ReDim STRP.tf_shaft(nF)
            ReDim STRP.tf_shaftForTorque(nF)
            ReDim STRP.tf_cylinder(nF)
            ReDim STRP.q(nF)
            ReDim STRP.U(nF)
            ReDim STRP.SL(nF)
            ReDim STRP.OCR(nF)
            ' ReDim Preserve on a Nothing array simply allocates it, so the first call works too.
            ReDim Preserve STRP.D_Shaft(nF)
            ReDim Preserve STRP.D_Cylinder(nF)
            ReDim STRP.MyXML(nF)
            ReDim STRP.PYpileRES(nF)

            ReDim STRP.AxialSpring(nF)
            ReDim STRP.AxialSpringTension(nF)


            ReDim STRP.MySurfaceAng(nF)
            ReDim STRP.KaLat(nF)
            ReDim STRP.KhLat(nF)
            ReDim STRP.KpLat(nF)
            ReDim STRP.N60(nF)
            ReDim STRP.N60(nF)
            ReDim STRP.N60_NotDepthCorrected(nF)
            ReDim STRP.Nspt(nF)

        End Sub

        ''' <summary>
        ''' Finds the stages with the highest geotechnical tension and compression ratios, records
        ''' their capacities and loads, then sets STRmax and CalculationState.
        ''' </summary>
        Public Sub DetermineCriticalLoadsAndStages()

            Dim STRmaxLocal As Double = 0
            FmaxComp = 0
            RmaxComp = 0
            FmaxTension = 0
            RmaxTension = 0
            RATmaxCompression = 0
            RATmaxTension = 0
            STRmaxLocal = 0
            iCritComp = 0
            iCritTen = 0

            ' Sentinel value -1 is set for RmaxComp_PY, while the other _PY fields are not reset
            ' here.
            RmaxComp_PY = -1
            YmaxComp_PY = 0
            STRmax = 0

            ' Comparisons use >= starting from 0. A stage with ratio 0 can become critical, and on
            ' ties the later stage wins.
            For i As Integer = 0 To Me.IsActive.GetUpperBound(0)
                ' Tension and compression are tracked independently, so iCritTen and iCritComp can
                ' point to different stages.
                If Me.StressCheckGEOtension(i) >= Me.RATmaxTension Then
                    iCritTen = i
                    RATmaxTension = StressCheckGEOtension(i)
                    RmaxTension = PallGEOtension(i)
                    ' Only negative FxTension values count. For example, -40 gives FmaxTension =
                    ' 40, while +15 gives 0.
                    FmaxTension = Math.Abs(Math.Min(FxTension(i), 0))
                End If
                ' The compression check reads PallGEO and Fx of the governing stage without sign
                ' changes.
                If Me.StressCheckGEOcomp(i) >= Me.RATmaxCompression Then
                    iCritComp = i
                    RATmaxCompression = StressCheckGEOcomp(i)
                    RmaxComp = PallGEO(i)
                    FmaxComp = Fx(i)
                End If
                STRmaxLocal = Math.Max(STRmaxLocal, StressCheckMaxSTR)
            Next

            ' STRmax is the largest of the two geotechnical ratios and the structural maximum, so
            ' it reflects whichever check governs.
            Me.STRmax = Math.Max(Me.RATmaxCompression, Me.RATmaxTension)

            Me.STRmax = Math.Max(Me.STRmax, STRmaxLocal)
            Me.STRmax = Math.Max(Me.STRmax, StressCheckMaxSTR)
            ' A ratio of exactly 1 already counts as state 2.
            If Me.STRmax >= 1 Then
                Me.CalculationState = 2
            Else : Me.CalculationState = 1
            End If

        End Sub

        ''' <summary>
        ''' Raises StressCheckMaxSTR with one stage's structural ratio. Inactive stages are ignored,
        ''' and the value only grows, so it must be reset elsewhere before a new run.
        ''' </summary>
        Public Sub DetermineCriticalStructuralCheck(ByRef MyN As Integer)
            If Me.IsActive(MyN) = False Then Exit Sub
            StressCheckMaxSTR = Math.Max(StressCheckMaxSTR, StressCheckSTR(MyN))
        End Sub

        ''' <summary>
        ''' Compares the stage's compression and tension geotechnical ratios. Equal ratios,
        ''' including both zero, are reported as tension.
        ''' </summary>
        Public Function CriticalStageIsTension(ByRef MyN As Integer) As Boolean
            If Me.StressCheckGEOcomp(MyN) > Me.StressCheckGEOtension(MyN) Then
                CriticalStageIsTension = False
            Else : CriticalStageIsTension = True
            End If

        End Function

        ''' <summary>
        ''' Returns the first stage with the highest StressCheckGEO ratio. MyO starts at 0 and the
        ''' test is strict, so when all ratios are zero or negative the result is stage 0.
        ''' </summary>
        Public Function DetermineCriticalCompressionStage() As Integer
            Dim i As Integer = 0
            Dim MyO As Double
            ' Loops over StressCheckGEO bounds. For example, ratios 0.4, 0.9, 0.9 return stage 1,
            ' because the second 0.9 is not strictly greater.
            For MyN As Integer = 0 To Me.StressCheckGEO.GetUpperBound(0)
                If Me.StressCheckGEO(MyN) > MyO Then
                    i = MyN
                    MyO = Math.Max(MyO, Me.StressCheckGEO(MyN))
                End If
            Next
            Return i
        End Function

        ''' <summary>
        ''' Same search as DetermineCriticalCompressionStage but on StressCheckGEOtension. The loop
        ''' bound is taken from StressCheckGEO, which Redim_ResultsNstages sizes identically.
        ''' </summary>
        Public Function DetermineCriticalTensionStage() As Integer
            Dim i As Integer = 0
            Dim MyO As Double
            For MyN As Integer = 0 To Me.StressCheckGEO.GetUpperBound(0)
                If Me.StressCheckGEOtension(MyN) > MyO Then
                    i = MyN
                    MyO = Math.Max(MyO, Me.StressCheckGEOtension(MyN))
                End If
            Next
            Return i
        End Function


        ''' <summary>
        ''' Find lateral force at DX level.
        ''' </summary>
        ''' <param name="PY"></param>
        ''' <param name="myDX"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function FindLateralForceAtDX(ByRef PY() As LateralPilePushOverResult, ByRef myDX As Double) As Double

            ' Returns 0 for a missing curve. Otherwise the force values are looked up against
            ' displacement through Find_VALatX, and 0 is returned when that lookup reports
            ' failure.
            If PY Is Nothing Then Return 0
            Dim N As Integer = PY.GetUpperBound(0)
            Dim Px(N) As Double
            Dim Dy(N) As Double
            For i As Integer = 0 To N
                Px(i) = PY(i).Fx
                Dy(i) = PY(i).DX
            Next
            ' The result variable is an Object, so the returned value converts back to Double on
            ' return.
            Dim Pat As Object
            If Find_VALatX(Dy, Px, myDX, Pat) Then
                Return Pat
            Else : Return 0
            End If

        End Function

        ''' <summary>
        ''' Find force P at displacement y.
        ''' </summary>
        ''' <param name="PY"></param>
        ''' <param name="myDX"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function FindForceAtY(ByRef PY As PYresponse, ByRef myDX As Double) As Double

            ' A curve with no loads returns 0. A failed Find_VALatX lookup, with y as abscissa and
            ' P as ordinate, also returns 0.
            If PY.P Is Nothing Then Return 0

            Dim Pat As Double
            If Find_VALatX(PY.y, PY.P, myDX, Pat) Then
                Return Pat
            Else : Return 0
            End If

        End Function


        ''' <summary>
        ''' Largest absolute x-x moment at either end of any node in stage MyN. It matches
        ''' GetMaxAbsMomentXX(MyN) but reads PYpileRES without checking it first.
        ''' </summary>
        Public Function GetMaxAbsMoment(ByRef MyN As Integer) As Double
            Dim Mmax As Double
            ' Each node contributes both its top and bottom moments, because the peak can fall at
            ' either end.
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).MTOP_XX))
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).MBOT_XX))
            Next
            Return Mmax
        End Function
        Public Function GetMaxAbsShear(ByRef MyN As Integer) As Double
            Dim Vmax As Double
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Vmax = Math.Max(Vmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).VTOP_XX))
                Vmax = Math.Max(Vmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).VBOT_XX))
            Next
            Return Vmax
        End Function
        ''' <summary>
        ''' Maximum over all stages. Each stage call returns 0 when that stage has no node results,
        ''' so the overall result is at least 0.
        ''' </summary>
        Public Function GetMaxAbsMomentXX() As Double
            Dim Mmax As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                Mmax = Math.Max(Mmax, GetMaxAbsMomentXX(i))
            Next
            Return Mmax
        End Function
        ''' <summary>
        ''' Stage version: absolute maximum of MTOP_XX and MBOT_XX over all nodes, or 0 for a stage
        ''' without node results.
        ''' </summary>
        Public Function GetMaxAbsMomentXX(ByRef MyN As Integer) As Double

            If Me.StressPoints(MyN).PYpileRES Is Nothing Then
                Return 0
            End If
            Dim Mmax As Double
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).MTOP_XX))
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).MBOT_XX))
            Next
            Return Mmax
        End Function
        Public Function GetMaxAbsMomentYY() As Double
            Dim Mmax As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                Mmax = Math.Max(Mmax, GetMaxAbsMomentYY(i))
            Next
            Return Mmax
        End Function
        Public Function GetMaxAbsMomentYY(ByRef MyN As Integer) As Double
            If Me.StressPoints(MyN).PYpileRES Is Nothing Then Return 0
            Dim Mmax As Double
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).MTOP_YY))
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).MBOT_YY))
            Next
            Return Mmax
        End Function
        ''' <summary>
        ''' Largest plan-resultant moment over all stages, used by SetMaxMinValuesFromAllStages for
        ''' McombMax.
        ''' </summary>
        Public Function GetMaxAbsMomentComb() As Double
            Dim Mmax As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                Mmax = Math.Max(Mmax, GetMaxAbsMomentComb(i))
            Next
            Return Mmax
        End Function
        Public Function GetMaxAbsMomentComb(ByRef MyN As Integer) As Double
            If Me.StressPoints(MyN).PYpileRES Is Nothing Then Return 0
            Dim Mmax As Double
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                ' The resultant is formed separately at top and bottom. For example, MTOP_XX = 6
                ' and MTOP_YY = 8 give 10, even if MBOT is smaller.
                Mmax = Math.Max(Mmax, Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(j).MTOP_XX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(j).MTOP_YY, 2)))
                Mmax = Math.Max(Mmax, Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(j).MBOT_XX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(j).MBOT_YY, 2)))
            Next
            Return Mmax
        End Function
        Public Function GetMaxAbsShearXX() As Double
            Dim Vmax As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                Vmax = Math.Max(Vmax, GetMaxAbsShearXX(i))
            Next
            Return Vmax
        End Function
        Public Function GetMaxAbsShearXX(ByRef MyN As Integer) As Double
            If Me.StressPoints(MyN).PYpileRES Is Nothing Then Return 0
            Dim Vmax As Double
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Vmax = Math.Max(Vmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).VTOP_XX))
                Vmax = Math.Max(Vmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).VBOT_XX))
            Next
            Return Vmax
        End Function
        Public Function GetMaxAbsShearYY() As Double
            Dim Vmax As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                Vmax = Math.Max(Vmax, GetMaxAbsShearYY(i))
            Next
            Return Vmax
        End Function
        Public Function GetMaxAbsShearYY(ByRef MyN As Integer) As Double
            If Me.StressPoints(MyN).PYpileRES Is Nothing Then Return 0
            Dim Vmax As Double
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Vmax = Math.Max(Vmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).VTOP_YY))
                Vmax = Math.Max(Vmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).VBOT_YY))
            Next
            Return Vmax
        End Function
        ''' <summary>
        ''' Largest resultant shear across stages, combining the x-x and y-y shears at each node
        ''' end.
        ''' </summary>
        Public Function GetMaxAbsShearXY() As Double
            Dim Vmax As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                Vmax = Math.Max(Vmax, GetMaxAbsShearXY(i))
            Next
            Return Vmax
        End Function
        Public Function GetMaxAbsShearXY(ByRef MyN As Integer) As Double
            If Me.StressPoints(MyN).PYpileRES Is Nothing Then Return 0
            Dim Vmax As Double
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Vmax = Math.Max(Vmax, Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(j).VTOP_XX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(j).VTOP_YY, 2)))
                Vmax = Math.Max(Vmax, Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(j).VBOT_XX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(j).VBOT_YY, 2)))
            Next
            Return Vmax
        End Function
        ''' <summary>
        ''' Largest plan displacement Sqrt(DX^2 + DY^2) over every node of every stage.
        ''' </summary>
        Public Function GetMaxAbsDxy() As Double
            Dim myD As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                myD = Math.Max(myD, GetMaxAbsDxy(i))
            Next
            Return myD
        End Function
        Public Function GetMaxAbsDxy(ByRef MyN As Integer) As Double
            If Me.StressPoints(MyN).PYpileRES Is Nothing Then Return 0
            Dim myD As Double
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                myD = Math.Max(myD, Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(j).DX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(j).DY, 2)))
            Next
            Return myD
        End Function
        ''' <summary>
        ''' Largest absolute x displacement across stages. GetMaxDy follows the same pattern for y.
        ''' </summary>
        Public Function GetMaxDx() As Double
            Dim mydX As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                mydX = Math.Max(mydX, GetMaxDx(i))
            Next
            Return mydX
        End Function
        Public Function GetMaxDx(ByRef MyN As Integer) As Double
            Dim mydX As Double

            If Me.StressPoints(MyN).PYpileRES Is Nothing Then
                Return 0
            End If

            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                mydX = Math.Max(mydX, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).DX))
            Next
            Return mydX
        End Function
        Public Function GetMaxDy() As Double
            Dim mydY As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                mydY = Math.Max(mydY, GetMaxDy(i))
            Next
            Return mydY
        End Function
        Public Function GetMaxDy(ByRef MyN As Integer) As Double
            Dim mydY As Double
            If Me.StressPoints(MyN).PYpileRES Is Nothing Then
                Return 0
            End If
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                mydY = Math.Max(mydY, Math.Abs(Me.StressPoints(MyN).PYpileRES(j).DY))
            Next
            Return mydY
        End Function

        ''' <summary>
        ''' Returns whichever of DzMin and DzMax is larger in magnitude, with its sign. For example,
        ''' DzMin = -3 and DzMax = 2 return -3, while DzMin = -1 and DzMax = 2 return 2. A tie
        ''' returns DzMin.
        ''' </summary>
        Public Function GetReportDZ() As Double

            Dim myDzMin As Double = Me.DzMin
            Dim myDzMax As Double = Me.DzMax
            ' The DzMax and DzMin fields must already have been set by
            ' SetMaxMinValuesFromAllStages.
            If Math.Abs(myDzMin) < myDzMax Then
                Return myDzMax
            Else : Return myDzMin
            End If
        End Function
        ''' <summary>
        ''' Same choice for one stage, computed directly from that stage's nodes instead of the
        ''' cached fields.
        ''' </summary>
        Public Function GetReportDZ(ByRef MyN As Integer) As Double
            Dim myDzMin As Double = GetMinDz(MyN)
            Dim myDzMax As Double = GetMaxDz(MyN)
            If Math.Abs(myDzMin) < myDzMax Then
                Return myDzMax
            Else : Return myDzMin
            End If
        End Function

        ''' <summary>
        ''' DZ is compared with sign, not absolute value. GetMaxDz starts at 0 so it is never
        ''' negative, and GetMinDz likewise is never positive.
        ''' </summary>
        Public Function GetMaxDz() As Double
            Dim mydZ As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                mydZ = Math.Max(mydZ, GetMaxDz(i))
            Next
            Return mydZ
        End Function
        Public Function GetMaxDz(ByRef MyN As Integer) As Double
            Dim mydZ As Double
            If Me.StressPoints(MyN).PYpileRES Is Nothing Then
                Return 0
            End If
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                mydZ = Math.Max(mydZ, Me.StressPoints(MyN).PYpileRES(j).DZ)
            Next
            Return mydZ
        End Function
        ''' <summary>
        ''' Smallest signed vertical displacement over all stages. It stays 0 when every node moves
        ''' upward or not at all.
        ''' </summary>
        Public Function GetMinDz() As Double
            Dim mydZ As Double
            For i As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                mydZ = Math.Min(mydZ, GetMinDz(i))
            Next
            Return mydZ
        End Function
        Public Function GetMinDz(ByRef MyN As Integer) As Double
            Dim mydZ As Double
            If Me.StressPoints(MyN).PYpileRES Is Nothing Then
                Return 0
            End If
            For j As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                mydZ = Math.Min(mydZ, Me.StressPoints(MyN).PYpileRES(j).DZ)
            Next
            Return mydZ
        End Function

        ''' <summary>
        ''' Builds a capacity-against-depth table with two header rows and one row per Zdepth entry.
        ''' When Zdepth is Nothing, S stays Nothing.
        ''' </summary>
        Public Sub GenerateDepthCapacityTable(ByRef S(,) As String, ByRef SP As Helical_Pile)
            S = Nothing
            If Me.Zdepth Is Nothing Then Exit Sub

            ' Two header rows plus the data rows. For example, ten depths (upper bound 9) give
            ' upper row index 11.
            Dim N As Integer = Me.Zdepth.GetUpperBound(0)
            N += 2

            ' Helical piles get an extra column for estimated installation torque.
            If SP.IsHelical Then
                ReDim S(5, N)
            Else
                ReDim S(4, N)
            End If

            ' Row 0 holds column names and row 1 holds units. Data starts at row 2.
            Dim pROW As Integer = 0
            S(0, pROW) = "Z"
            S(0, pROW + 1) = "(" & GeneralInfo.UnitL & ")"
            S(1, pROW) = "Q.Comp.Des"
            S(1, pROW + 1) = "(" & GeneralInfo.UnitF & ")"
            S(2, pROW) = "Q.Comp.Ult"
            S(2, pROW + 1) = "(" & GeneralInfo.UnitF & ")"
            S(3, pROW) = "Q.Tension.Des"
            S(3, pROW + 1) = "(" & GeneralInfo.UnitF & ")"
            S(4, pROW) = "Q.Tension.Ult"
            S(4, pROW + 1) = "(" & GeneralInfo.UnitF & ")"

            ' Each depth row reads FdepthCOMP, FdepthCOMP_ULT, FdepthTEN and FdepthTEN_ULT at the
            ' same index, so those arrays must be at least as long as Zdepth.
            If SP.IsHelical Then
                S(5, pROW) = "Est. Torque"
                S(5, pROW + 1) = "(" & GeneralInfo.UnitM & ")"
                Dim E As Integer = Me.Zdepth.GetUpperBound(0)
                For i As Integer = 0 To E
                    pROW = i + 2
                    S(0, pROW) = Math.Round(Me.Zdepth(i), 3)
                    S(1, pROW) = Math.Round(Me.FdepthCOMP(i), Project3D.GeneralInfo.RoundF)
                    S(2, pROW) = Math.Round(Me.FdepthCOMP_ULT(i), Project3D.GeneralInfo.RoundF)
                    S(3, pROW) = Math.Round(Me.FdepthTEN(i), Project3D.GeneralInfo.RoundF)
                    S(4, pROW) = Math.Round(Me.FdepthTEN_ULT(i), Project3D.GeneralInfo.RoundF)
                    Dim Tvalue As Double
                    ' Torque is looked up from the Ztorque/TtorqueCalc curve at the row depth.
                    ' When the lookup fails the cell shows N/A instead of a number.
                    If Find_VALatX(Me.Ztorque, Me.TtorqueCalc, Me.Zdepth(i), Tvalue) Then
                        S(5, pROW) = Math.Round(Tvalue, Project3D.GeneralInfo.RoundM)
                    Else : S(5, pROW) = "N/A"
                    End If
                Next
            Else
                Dim E As Integer = Me.Zdepth.GetUpperBound(0)
                For i As Integer = 0 To E
                    pROW = i + 2
                    S(0, pROW) = Math.Round(Me.Zdepth(i), 3)
                    S(1, pROW) = Math.Round(Me.FdepthCOMP(i), Project3D.GeneralInfo.RoundF)
                    S(2, pROW) = Math.Round(Me.FdepthCOMP_ULT(i), Project3D.GeneralInfo.RoundF)
                    S(3, pROW) = Math.Round(Me.FdepthTEN(i), Project3D.GeneralInfo.RoundF)
                    S(4, pROW) = Math.Round(Me.FdepthTEN_ULT(i), Project3D.GeneralInfo.RoundF)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Writes one row per soil point of a stage with stress, strength and shaft-friction
        ''' values. Helical piles get 14 columns and other piles 16. With OptIncludeHeaders, two
        ''' header rows come first.
        ''' </summary>
        Public Sub GenerateStressPointTable(ByRef SP As StressPoint, ByRef S(,) As String, ByRef OptIncludeHeaders As Boolean, ByRef MyI As ProjectInformation, ByRef HP As Helical_Pile)

            S = Nothing
            Dim EL As Integer
            ' With no soil data, EL = -1 and no data rows are written.
            If SP.SL Is Nothing Then
                EL = -1
            Else : EL = SP.SL.GetUpperBound(0)
            End If

            ' With headers and SL(0..19), nRows = 21, so S spans rows 0 to 21.
            Dim nRows As Integer = EL
            Dim Header = 0
            If OptIncludeHeaders Then Header = 2
            nRows += Header

            ' When there are no soil points and no headers, nRows stays -1 and S remains Nothing.
            If HP.IsHelical Then
                If nRows >= 0 Then
                    ReDim S(13, nRows)
                End If
            Else
                If nRows >= 0 Then
                    ReDim S(15, nRows)
                End If
            End If


            ' Headers show project units from MyI. Stress columns use UnitS, the bond column UnitQ
            ' and diameters UnitD.
            If OptIncludeHeaders Then
                If HP.IsHelical Then
                    Dim ROW As Integer = 0
                    S(0, ROW) = "El."
                    S(1, ROW) = "X"
                    S(2, ROW) = GREEK_Sigma & "v.eff"
                    S(3, ROW) = GREEK_Sigma & "h.eff"
                    S(4, ROW) = GREEK_Sigma & "v.tot"
                    S(5, ROW) = "Water u"
                    S(6, ROW) = GREEK_PHI
                    S(7, ROW) = "Bond q"
                    S(8, ROW) = "c"
                    S(9, ROW) = "t.shaft"
                    S(10, ROW) = "t.shaftTorque"
                    S(11, ROW) = "D_Shaft"
                    S(12, ROW) = "t.cylinder"
                    S(13, ROW) = "D_Cylinder"
                    S(0, ROW + 1) = "(" & MyI.UnitL & ")"
                    S(1, ROW + 1) = "(" & MyI.UnitL & ")"
                    S(2, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(3, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(4, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(5, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(6, ROW + 1) = "(deg)"
                    S(7, ROW + 1) = "(" & MyI.UnitQ & ")"
                    S(8, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(9, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(10, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(11, ROW + 1) = "(" & MyI.UnitD & ")"
                    S(12, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(13, ROW + 1) = "(" & MyI.UnitD & ")"
                Else
                    Dim ROW As Integer = 0
                    S(0, ROW) = "El."
                    S(1, ROW) = "X"
                    S(2, ROW) = GREEK_Sigma & "v.eff"
                    S(3, ROW) = GREEK_Sigma & "h.eff"
                    S(4, ROW) = GREEK_Sigma & "v.tot"
                    S(5, ROW) = "Water u"
                    S(6, ROW) = GREEK_PHI
                    S(7, ROW) = "OCR"
                    S(8, ROW) = "Kh"
                    S(9, ROW) = "Bond q"
                    S(10, ROW) = "c"
                    S(11, ROW) = GREEK_omega & ".pile"
                    S(12, ROW) = "V.pile"
                    S(13, ROW) = "t.shaft"
                    S(14, ROW) = "D_Shaft"
                    S(15, ROW) = "Perimeter"
                    S(0, ROW + 1) = "(" & MyI.UnitL & ")"
                    S(1, ROW + 1) = "(" & MyI.UnitL & ")"
                    S(2, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(3, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(4, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(5, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(6, ROW + 1) = "(deg)"
                    S(7, ROW + 1) = " "
                    S(8, ROW + 1) = " "
                    S(9, ROW + 1) = "(" & MyI.UnitQ & ")"
                    S(10, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(11, ROW + 1) = "(deg)"
                    S(12, ROW + 1) = "(" & MyI.UnitL & "3/" & MyI.UnitL & ")"
                    S(13, ROW + 1) = "(" & MyI.UnitS & ")"
                    S(14, ROW + 1) = "(" & MyI.UnitD & ")"
                    S(15, ROW + 1) = "(" & MyI.UnitL & ")"
                End If

            End If

            ' The data rows must agree with the column layout chosen above, so both layouts branch
            ' on HP.IsHelical.
            If EL >= 0 Then
                If HP.IsHelical Then
                    For i As Integer = 0 To EL
                        Dim ROW As Integer = i + Header
                        S(0, ROW) = Math.Round(SP.Z(i), 3)
                        S(1, ROW) = Math.Round(SP.X(i), 3)
                        S(2, ROW) = Math.Round(SP.SVeff(i), 3)
                        S(3, ROW) = Math.Round(SP.SHeff(i), 3)
                        S(4, ROW) = Math.Round(SP.SVtot(i), 3)
                        S(5, ROW) = Math.Round(SP.U(i), 3)
                        S(6, ROW) = Math.Round(SP.fr(i), 3)
                        S(7, ROW) = Math.Round(SP.q(i), 3)
                        S(8, ROW) = Math.Round(SP.c(i), 3)
                        S(9, ROW) = Math.Round(SP.tf_shaft(i), 3)
                        S(10, ROW) = Math.Round(SP.tf_shaftForTorque(i), 3)
                        S(11, ROW) = Math.Round(SP.D_Shaft(i), MyI.RoundDX)
                        S(12, ROW) = Math.Round(SP.tf_cylinder(i), 3)
                        S(13, ROW) = Math.Round(SP.D_Cylinder(i), MyI.RoundDX)
                    Next
                    ' Exit so the non-helical layout below does not overwrite the helical rows.
                    Exit Sub
                End If

                For i As Integer = 0 To EL
                    Dim ROW As Integer = i + Header
                    S(0, ROW) = Math.Round(SP.Z(i), 3)
                    S(1, ROW) = Math.Round(SP.X(i), 3)
                    S(2, ROW) = Math.Round(SP.SVeff(i), 3)
                    S(3, ROW) = Math.Round(SP.SHeff(i), 3)
                    S(4, ROW) = Math.Round(SP.SVtot(i), 3)
                    S(5, ROW) = Math.Round(SP.U(i), 3)
                    S(6, ROW) = Math.Round(SP.fr(i), 3)
                    S(7, ROW) = Math.Round(SP.OCR(i), 3)
                    S(8, ROW) = Math.Round(SP.KhLat(i), 3)
                    S(9, ROW) = Math.Round(SP.q(i), 3)
                    S(10, ROW) = Math.Round(SP.c(i), 3)
                    S(11, ROW) = Math.Round(SP.Omega(i), 3)
                    ' Pile volume per length gets two extra decimals beyond RoundDX because the
                    ' values are small.
                    S(12, ROW) = Math.Round(SP.Vpile(i), MyI.RoundDX + 2)
                    S(13, ROW) = Math.Round(SP.tf_shaft(i), 3)
                    S(14, ROW) = Math.Round(SP.D_Shaft(i), MyI.RoundDX)
                    S(15, ROW) = Math.Round(SP.PER(i), 3)
                Next


            End If
        End Sub
        ''' <summary>
        ''' Writes one row per soil point with the lateral P-y model name and only the parameters
        ''' that model uses, leaving the others blank.
        ''' </summary>
        Public Sub GenerateStressPointTableLateral(ByRef SP As StressPoint, ByRef S(,) As String, ByRef OptIncludeHeaders As Boolean, ByRef MyI As ProjectInformation)

            S = Nothing
            Dim EL As Integer
            If SP.SL Is Nothing Then
                EL = -1
            Else : EL = SP.SL.GetUpperBound(0)
            End If

            Dim nRows As Integer = EL
            Dim Header = 0
            If OptIncludeHeaders Then Header = 2
            nRows += Header

            ' Ten columns. S stays Nothing when there are no points and no headers.
            If nRows >= 0 Then
                ReDim S(9, nRows)
            End If

            If OptIncludeHeaders Then
                Dim ROW As Integer = 0
                S(0, ROW) = "El."
                S(1, ROW) = "X"
                S(2, ROW) = "Model"
                S(3, ROW) = "Ka"
                S(4, ROW) = "Kp"
                S(5, ROW) = "Kreese"
                S(6, ROW) = "e50"
                S(7, ROW) = "Krm"
                S(8, ROW) = "RQD"
                S(9, ROW) = "Qu"
                S(0, ROW + 1) = "(" & MyI.UnitL & ")"
                S(1, ROW + 1) = "(" & MyI.UnitL & ")"
                S(2, ROW + 1) = "Model"
                S(3, ROW + 1) = " "
                S(4, ROW + 1) = " "
                S(5, ROW + 1) = " "
                S(6, ROW + 1) = "(" & MyI.UnitFSUB & ")"
                S(7, ROW + 1) = "Krm"
                S(8, ROW + 1) = "(%)"
                S(9, ROW + 1) = "(" & MyI.UnitS & ")"
            End If

            ' Row index is point index plus the header offset, which is 0 or 2.
            If EL >= 0 Then
                For i As Integer = 0 To EL
                    Dim ROW As Integer = i + Header
                    S(0, ROW) = Math.Round(SP.Z(i), 3)
                    S(1, ROW) = Math.Round(SP.X(i), 3)
                    Dim is_sand As Boolean = False
                    Dim is_clay As Boolean = False
                    Dim is_rock As Boolean = False
                    Dim PYmodel As String
                    ' Codes 0 to 2 are sand-type models, 3, 4 and 6 clay-type models, and 5 rock.
                    ' Any other code leaves PYmodel unset and every parameter cell blank.
                    Select Case SP.SL(i).PYmodel
                        Case 0
                            PYmodel = "Sand API"
                            is_sand = True
                        Case 1
                            PYmodel = "Sand Reese"
                            is_sand = True
                        Case 2
                            PYmodel = "Silt Reese"
                            is_sand = True

                        Case 6
                            PYmodel = "Soft clay"
                            is_clay = True
                        Case 3
                            PYmodel = "Stiff clay NW"
                            is_clay = True
                        Case 4
                            PYmodel = "Stiff clay FW"
                            is_clay = True

                        Case 5
                            PYmodel = "Weak rock"
                            is_rock = True

                    End Select

                    ' The case order does not matter since each code matches only one case.
                    S(2, ROW) = PYmodel
                    ' Sand-type rows show Ka, Kp and the Reese k. The Ka and Kp come from the
                    ' stress point, but k comes from the soil record.
                    If is_sand Then
                        S(3, ROW) = Math.Round(SP.KaLat(i), 3)
                        S(4, ROW) = Math.Round(SP.KpLat(i), 3)
                        S(5, ROW) = Math.Round(SP.SL(i).kReese, 3)
                    Else
                        S(3, ROW) = " "
                        S(4, ROW) = " "
                        S(5, ROW) = " "
                    End If

                    ' Only clay-type rows show e50.
                    If is_clay Then
                        S(6, ROW) = Math.Round(SP.SL(i).e50, 3)
                    Else
                        S(6, ROW) = " "
                    End If

                    ' Rock rows show Krm to six decimals, plus RQD and rock Qu.
                    If is_rock Then
                        S(7, ROW) = Math.Round(SP.SL(i).Krm, 6)
                        S(8, ROW) = Math.Round(SP.SL(i).RQD, 2)
                        S(9, ROW) = Math.Round(SP.SL(i).RockQu, 3)
                    Else
                        S(7, ROW) = " "
                        S(8, ROW) = " "
                        S(9, ROW) = " "
                    End If


                Next
            End If
        End Sub
        ''' <summary>
        ''' Writes the lateral analysis results for each point of a stage: displacement, moment,
        ''' shear, slope, vertical stress, stiffness and spring reactions, all in the x-x plane.
        ''' </summary>
        Public Sub GenerateLateralAnalysisPointResultsTable(ByRef SP As StressPoint, ByRef S(,) As String, ByRef OptIncludeHeaders As Boolean, ByRef MyI As ProjectInformation, ByRef MyN As Integer)

            S = Nothing
            Dim EL As Integer
            If SP.SL Is Nothing Then
                EL = -1
            Else : EL = SP.SL.GetUpperBound(0)
            End If

            Dim nRows As Integer = EL
            Dim Header = 0
            If OptIncludeHeaders Then Header = 2
            nRows += Header

            If nRows >= 0 Then
                ReDim S(10, nRows)
            End If

            If OptIncludeHeaders Then
                Dim ROW As Integer = 0
                S(0, ROW) = "El."
                S(1, ROW) = "X"
                S(2, ROW) = GREEK_DELTA & ".hor"
                S(3, ROW) = "Moment"
                S(4, ROW) = "Shear"
                S(5, ROW) = "Slope"
                S(6, ROW) = GREEK_Sigma & ".v"
                S(7, ROW) = "EI"
                S(8, ROW) = "Spring R"
                S(9, ROW) = "Spring Pres."
                S(10, ROW) = "Soil Dist. Load"
                S(0, ROW + 1) = "(" & MyI.UnitL & ")"
                S(1, ROW + 1) = "(" & MyI.UnitL & ")"
                S(2, ROW + 1) = "(" & MyI.UnitD & ")"
                S(3, ROW + 1) = "(" & MyI.UnitM & ")"
                S(4, ROW + 1) = "(" & MyI.UnitF & ")"
                S(5, ROW + 1) = "(rad)"
                S(6, ROW + 1) = "(" & MyI.UnitS & ")"
                S(7, ROW + 1) = "(" & MyI.UnitF & " " & MyI.UnitD & "^2)"
                S(8, ROW + 1) = "(" & MyI.UnitF & ")"
                S(9, ROW + 1) = "(" & MyI.UnitS & ")"
                S(10, ROW + 1) = "(" & MyI.UnitF & "/" & MyI.UnitL & ")"
            End If

            If EL >= 0 Then
                For i As Integer = 0 To EL
                    Dim ROW As Integer = i + Header
                    ' Moment and shear come from the bottom end of each node segment.
                    S(0, ROW) = Math.Round(SP.Z(i), 3)
                    S(1, ROW) = Math.Round(SP.X(i), 3)
                    S(2, ROW) = Math.Round(SP.PYpileRES(i).DX, MyI.RoundDX)
                    S(3, ROW) = Math.Round(SP.PYpileRES(i).MBOT_XX, MyI.RoundM)
                    S(4, ROW) = Math.Round(SP.PYpileRES(i).VBOT_XX, MyI.RoundF)
                    S(5, ROW) = Math.Round(SP.PYpileRES(i).THETA, 7)
                    S(6, ROW) = Math.Round(SP.SVtot(i), MyI.RoundF)
                    ' EI is multiplied by ConvLD squared, presumably so the stiffness is shown in
                    ' the length unit displayed by the header.
                    S(7, ROW) = Math.Round(SP.PYpileRES(i).EI * Math.Pow(MyI.ConvLD, 2), MyI.RoundDX)
                    S(8, ROW) = Math.Round(SP.PYpileRES(i).HReaction_XX, MyI.RoundF)
                    ' Spring pressure is the distributed reaction divided by the shaft diameter.
                    ' Double division does not throw, so a zero diameter yields an infinite or NaN
                    ' cell.
                    S(9, ROW) = Math.Round(SP.PYpileRES(i).FReaction_XX / SP.D_Shaft(i), MyI.RoundF + 1)
                    S(10, ROW) = Math.Round(SP.PYpileRES(i).FReaction_XX, MyI.RoundF + 1)

                Next
            End If
        End Sub

        ''' <summary>
        ''' Draws the estimated installation torque against elevation beside the pile. When
        ''' OptShowCAP is set, it also draws a vertical line at the anchor torque capacity.
        ''' </summary>
        Public Sub DrawTorqueGraph(ByRef MyN As Integer, ByRef g As Graphics,
                             MyInfo As MODprojectInfo.ProjectInformation,
             ByRef SCLy As Double,
             ByRef Ymax As Double,
             ByRef Xo As Integer, ByRef Yo As Integer,
             ByRef MyFontTitle As Font,
             ByRef MyFont As Font,
             ByRef MyWidth As Integer,
             ByRef MyGS As GraphSetting,
             ByRef DS As DesignSection, ByRef OptShowCAP As Boolean, ByRef AddYtitle As Integer, ByRef AddXoffset As Integer, ByRef SP As Pile)

            Dim GRP As GraphSetting

            ' Any runtime error jumps straight to the capacity-line code at L0, skipping the rest
            ' of the torque plot.
            On Error GoTo L0


            'FIND MAX THROUGHOUT ALL STAGES
            Dim Tmax As Double = Array_FindMax(Me.TtorqueCalc)
            ' The axis range includes the anchor torque capacity Ty, so the capacity line always
            ' fits on the axis.
            Tmax = Math.Max(Tmax, HelicalAnchors(SP.MyPile.Index).Ty)
            GRP.Xmax = Tmax
            GRP.Xmin = 0
            GRP.MajorGridX = 10
            GRP.MinorGridX = 5


            Dim myEnd As Double = 0
            ' Grid spacing depends on the unit system: 10/2 for system 1 and 50/10 for systems 2
            ' and above. Other values keep the 10/5 set above.
            Select Case MyInfo.UnitSystem

                Case 1

                    myEnd = 0
                    GRP.MajorGridX = 10
                    GRP.MinorGridX = 2

                Case Is >= 2
                    myEnd = 0
                    GRP.MajorGridX = 50
                    GRP.MinorGridX = 10
            End Select
            ' Xmax is rounded up to a whole number of minor divisions, and to at least two major
            ' divisions. For example, Tmax = 37 with minor grid 2 gives 36, then 38, and max(38,
            ' 20) leaves 38.
            GRP.Xmax = Int(Tmax / GRP.MinorGridX) * GRP.MinorGridX
            If GRP.Xmax < Tmax Then GRP.Xmax += GRP.MinorGridX
            GRP.Xmax = Math.Max(GRP.Xmax, 2 * GRP.MajorGridX)

            'CHECK IS EXCEED RANGE
            If (Tmax - myEnd) / GRP.MajorGridX > 5 Then
                ' Doubles both grid spacings until five or fewer major divisions cover the range.
                ' For Tmax = 130 and major 10: step 20, range 140; step 40, range 160. Then 160/40
                ' = 4 ends the loop.
                Do While (Tmax - myEnd) / GRP.MajorGridX > 5
                    GRP.MajorGridX *= 2
                    GRP.MinorGridX *= 2
                    ' With myEnd = 0 this leaves myEnd at 0. Otherwise it moves myEnd down to a
                    ' multiple of the new major step.
                    If -Int(Math.Abs(myEnd / GRP.MajorGridX)) * GRP.MajorGridX <> myEnd Then
                        myEnd = -Int(Math.Abs(myEnd / GRP.MajorGridX)) * GRP.MajorGridX - GRP.MajorGridX
                    Else : myEnd = -Int(Math.Abs(myEnd / GRP.MajorGridX)) * GRP.MajorGridX
                    End If

                    ' Tmax is rounded up to a whole major step so the loop test sees the padded
                    ' range.
                    If Int(Tmax / GRP.MajorGridX) * GRP.MajorGridX <> Tmax Then
                        Tmax = Int(Tmax / GRP.MajorGridX) * GRP.MajorGridX + GRP.MajorGridX
                    Else : Tmax = Int(Tmax / GRP.MajorGridX) * GRP.MajorGridX
                    End If
                Loop
            End If
            ' Even a tiny torque range spans at least one major division.
            GRP.Xmax = Math.Max(GRP.Xmax, GRP.MajorGridX)

            GRP.XaxisPen = New Pen(Color.Black)
            GRP.XaxisPen.Width = 1
            GRP.UseAutoScale = False
            GRP.MajorGridPenX = New Pen(Color.DarkGray)
            GRP.MajorGridPenX.Width = 1
            GRP.MajorGridPenY = New Pen(Color.LightGray)
            GRP.MajorGridPenY.Width = 1
            GRP.MinorGridPenX = New Pen(Color.LightGray)
            GRP.MinorGridPenX.Width = 1
            GRP.MinorGridPenY = New Pen(Color.DarkGray)
            GRP.MinorGridPenY.Width = 1
            GRP.LegendLocate = 3
            GRP.ShowLegend = True
            GRP.TickSizeX = 8
            GRP.TickSizeY = 10
            GRP.UseMajorGridX = True
            GRP.UseMajorGridY = True
            GRP.UseMajorTickX = True
            GRP.UseMajorTickY = True
            GRP.UseMinorGridX = False
            GRP.UseMinorGridY = False
            GRP.UseMinorTickX = True
            GRP.UseMinorTickY = False
            GRP.ReverseY = True
            GRP.Xtitle = "Torque (EST)" & MyInfo.UnitM
            GRP.ScaleY = SCLy
            GRP.UseAutoScale = False
            GRP.ReverseX = False
            GRP.Ymax = MyGS.Ymax
            GRP.Ymin = MyGS.Ymin
            GRP.CustomLocateZeroX = True
            ' Horizontal origin of the torque axis, found from the right edge of the project
            ' drawing in screen pixels, then shifted left by the graph width and any extra offset.
            Dim CustomLoc As Integer = Xo + (DS.ProjectInfo.Right - MyGS.Xmin) * MyGS.ScaleX - 30
            CustomLoc = CustomLoc - MyWidth - AddXoffset
            ' Vertical origin: the SP.Z elevation mapped to pixels with the shared vertical scale
            ' SCLy, so the torque plot lines up with the pile drawing.
            Dim CustomLZy As Integer = Yo + (MyInfo.Top - SP.Z()) * SCLy
            GRP.CustomLocation.X = CustomLoc
            GRP.CustomLocation.Y = CustomLZy

            ' Model-space X of the graph origin, passed to the results tracker.
            Dim Nn As Double = MyGS.Xmin + (CustomLoc - Xo) / MyGS.ScaleX
            ' Pixels per torque unit. For example, a 150-pixel width over 0 to 40 gives 3.75.
            GRP.ScaleX = MyWidth / (GRP.Xmax - GRP.Xmin)
            DrawXAxis(g, CustomLoc, CustomLZy - 20 - AddYtitle, GRP, MyFontTitle, MyFont)

            ' Ztorque and TtorqueCalc must have the same length, because each elevation pairs with
            ' the torque at the same index.
            Dim Nd As Integer = Ztorque.GetUpperBound(0)
            Dim ZX(Nd) As Double

            For i As Integer = 0 To Nd
                ' Depth along the pile becomes elevation through the sine of SP.Angle in degrees.
                ' At 90 the full depth is subtracted from SP.Z, and at 30 only half of it.
                ZX(i) = SP.Z() - Ztorque(i) * Math.Sin(SP.Angle * Math.PI / 180)

            Next

            ' The torque values are passed first and the elevations second, matching the capacity
            ' line drawn at L0.
            Draw_NewSingleArrayGraph(g, TtorqueCalc, ZX, 1, GRP,
                                               DrawResultsSettings(39),
                                                          GRP.ScaleX, CustomLoc, Xo, Yo, False, "", 2, Brushes.LightBlue, False, GRP, 2, MyFont)
            'GET SCALE FACTOR

            MOD_PileResultsTracker.PileResultsTracking.SetFromTorque(MyN, SP, MyGS, Nn, Xo, Yo, GRP)


' Also reached after an error. If ZX was never built, the capacity line is skipped.
L0:
            ' The capacity line is drawn only when requested and when elevation data exist.
            If OptShowCAP = False Or ZX Is Nothing Then Exit Sub
            Dim xC(1) As Double
            Dim yC(1) As Double
            xC(0) = SP.Z
            xC(1) = ZX(Nd)
            ' A two-point line at constant |Ty| from SP.Z down to the deepest torque elevation.
            yC(0) = Math.Abs(HelicalAnchors(SP.MyPile.Index).Ty)
            yC(1) = yC(0)
            Draw_NewSingleArrayGraph(g, yC, xC, 1, GRP,
                         DrawResultsSettings(40),
                                    GRP.ScaleX, CustomLoc, Xo, Yo, False, "", 2, Brushes.LightBlue, False, GRP, 2, MyFont)
            Exit Sub


        End Sub
        ''' <summary>
        ''' Builds a table of depth and estimated torque. When Zdepth exists it adds design and
        ''' ultimate compression capacity columns.
        ''' </summary>
        Public Sub GenerateTorqueInstallationTable(ByRef S(,) As String)
            Dim nTorque As Integer
            If Me.TorqueIsCalculated = False Then
                nTorque = -1
            Else : nTorque = Me.Ztorque.GetUpperBound(0)
            End If
            ' Two header rows plus one row per torque point. When torque is not calculated,
            ' nTorque = -1 and only the header rows exist.
            Dim N As Integer = nTorque + 2
            Dim IncludeCapacity As Boolean

            ' Capacity columns are added only when depth capacity results exist.
            If Me.Zdepth IsNot Nothing Then
                ReDim S(3, N)
                IncludeCapacity = True
            Else
                ReDim S(1, N)
            End If

            Dim ROW As Integer = 0
            S(0, ROW) = "Depth"
            S(1, ROW) = "Est. Torque"

            ROW = 1
            S(0, ROW) = "(" & GeneralInfo.UnitL & ")"
            S(1, ROW) = "(" & GeneralInfo.UnitM & ")"

            If IncludeCapacity Then
                ROW = 0
                S(2, ROW) = "Design Comp. Capacity"
                S(3, ROW) = "Ultimate Comp. Capacity"

                ROW = 1
                S(2, ROW) = "(" & GeneralInfo.UnitF & ")"
                S(3, ROW) = "(" & GeneralInfo.UnitF & ")"
            End If


            ' Data rows start at row 2, after the name and unit rows.
            If nTorque >= 0 Then
                For i As Integer = 0 To nTorque
                    ROW = i + 2
                    S(0, ROW) = Math.Round(Me.Ztorque(i), 3)
                    S(1, ROW) = Math.Round(Me.TtorqueCalc(i), Project3D.GeneralInfo.RoundM)

                    If IncludeCapacity Then
                        ' Capacity is read at the torque index i, so FdepthCOMP and FdepthCOMP_ULT
                        ' must have at least as many entries as Ztorque.
                        S(2, ROW) = Math.Round(Me.FdepthCOMP(i), Project3D.GeneralInfo.RoundF)
                        S(3, ROW) = Math.Round(Me.FdepthCOMP_ULT(i), Project3D.GeneralInfo.RoundF)
                    End If
                Next
            End If


        End Sub

        ''' <summary>
        ''' Returns the load on curve PY at displacement y, and holds the last load once y passes
        ''' the last displacement. For example, y = [0, 5, 10] with P = [0, 50, 80] returns 80 for y
        ''' = 12.
        ''' </summary>
        Public Function ReturnPatY(ByRef PY As PYresponse, ByRef y As Double) As Double
            Dim Pat As Double
            ' Largest displacement on the curve, taken from the last entry, so y values must be in
            ' ascending order.
            Dim Fmax As Double = PY.y(PY.y.GetUpperBound(0))

            'CHECK IF Y EXCEED THE LAST POINT. IN THAT CASE, TAKE NOMINAL VALUE
            If y <= Fmax Then
                ' Within the curve range the value comes from Find_VALatX. Its success flag is not
                ' checked, so Pat stays 0 on failure.
                Find_VALatX(PY.y, PY.P, y, Pat)
            Else
                'use last point
                Pat = PY.P(PY.P.GetUpperBound(0))
            End If
            Return Pat
        End Function

        ''' <summary>
        ''' Walks the nodes of stage MyN from the top and returns McapXX at the first node whose X-Z
        ''' distance from node 0 reaches mydepth. It returns 0 when no node is that far.
        ''' </summary>
        Public Function GetMcapAtDepth(ByRef mydepth As Double, ByRef MyN As Integer, ByRef DR_SIDE As Integer) As Double

            Dim myM As Double
            Dim N As Integer = Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)

            For i As Integer = 0 To N

                'Check capacity at depth
                If Math.Sqrt(Math.Pow(Me.StressPoints(MyN).X(0) - Me.StressPoints(MyN).X(i), 2) + Math.Pow(Me.StressPoints(MyN).Z(0) - Me.StressPoints(MyN).Z(i), 2)) >= mydepth Then
                    If DR_SIDE <= 0 Then
                        myM = Me.StressPoints(MyN).PYpileRES(i).McapXX
                    Else
                        myM = Me.StressPoints(MyN).PYpileRES(i).McapXX
                    End If
                    Return myM
                End If
            Next
            Return 0

        End Function

        ''' <summary>
        ''' Same depth search as GetMcapAtDepth, returning the x-x shear capacity of the first node
        ''' at or beyond mydepth, or 0 when none is that far.
        ''' </summary>
        Public Function GetVcapAtDepth(ByRef mydepth As Double, ByRef MyN As Integer) As Double
            Dim myV As Double
            Dim N As Integer = Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
            For i As Integer = 0 To N
                If Math.Sqrt(Math.Pow(Me.StressPoints(MyN).X(0) - Me.StressPoints(MyN).X(i), 2) + Math.Pow(Me.StressPoints(MyN).Z(0) - Me.StressPoints(MyN).Z(i), 2)) >= mydepth Then
                    myV = Me.StressPoints(MyN).PYpileRES(i).VcapXX
                    Return myV
                End If
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Returns the lateral force at which the push-over curve reaches moment myMom, evaluated
        ''' between the two bracketing points. The M values must rise with point index.
        ''' </summary>
        Public Function ReturnLateralFxAtMoment(ByRef lat1 As LateralPileStagePYresults, ByRef myMom As Double) As Double

            Dim N As Integer = lat1.PY.GetUpperBound(0)
            Dim Mmax As Double = lat1.PY(N).M
            ' Moments above the last point return the last force. For example, M = [0, 10, 20]
            ' with Fx = [0, 5, 8] and myMom = 25 give 8.
            If myMom > Mmax Then
                Return lat1.PY(N).Fx
            End If
            ' myMom = 15 falls between points 1 and 2, so Find_VALinBetweenX works with (10, 5)
            ' and (20, 8). A moment below the first point returns 0.
            For i As Integer = 0 To N - 1
                If myMom >= lat1.PY(i).M And myMom <= lat1.PY(i + 1).M Then
                    Return CDbl(Find_VALinBetweenX(myMom, lat1.PY(i).M, lat1.PY(i).Fx, lat1.PY(i + 1).M, lat1.PY(i + 1).Fx))
                End If
            Next
            Return 0


        End Function


        ''' <summary>
        ''' Builds moment envelopes per node across stages iST1 to iST2. Mpos keeps the largest
        ''' value and Mneg the smallest, each including zero. When OptSetUltimate is set, each
        ''' stage's moments are first scaled by its FS_STR_Wall.
        ''' </summary>
        Public Sub SetEnvelopeMoments(ByRef iST1 As Integer,
                                      ByRef iST2 As Integer,
                                        ByRef Mneg() As Double, ByRef Mpos() As Double, ByRef OptSetUltimate As Boolean, ByRef DS As DesignSection)
            Dim iFrom As Integer = 0

            ' A negative iST2 means up to the last stage, and a negative iST1 means from stage 0.
            Dim iTo = Me.IsActive.GetUpperBound(0)
            If iST2 >= 0 Then iTo = iST2
            If iST1 >= 0 Then iFrom = iST1

            ' Node count comes from stage iST1, so iST1 must be a valid stage and every stage in
            ' the range needs at least that many nodes.
            Dim nPoints As Integer = Me.StressPoints(iST1).PYpileRES.GetUpperBound(0)
            ReDim Mneg(nPoints)
            ReDim Mpos(nPoints)

            For si As Integer = iFrom To iTo
                Dim FT As Double = 1
                If OptSetUltimate Then
                    ' Each stage uses its own structural factor from the design section.
                    FT = DS.Stages(si).FS_STR_Wall
                End If
                For i As Integer = 0 To nPoints
                    ' Worked: MTOP = 10 and MBOT = -6 with factor 1.5 give Mpos = 15 and Mneg =
                    ' -9, since both start at zero.
                    Mpos(i) = Math.Max(Mpos(i), Me.StressPoints(si).PYpileRES(i).MTOP_XX * FT)
                    Mpos(i) = Math.Max(Mpos(i), Me.StressPoints(si).PYpileRES(i).MBOT_XX * FT)
                    Mneg(i) = Math.Min(Mneg(i), Me.StressPoints(si).PYpileRES(i).MTOP_XX * FT)
                    Mneg(i) = Math.Min(Mneg(i), Me.StressPoints(si).PYpileRES(i).MBOT_XX * FT)
                Next

            Next

        End Sub
        ''' <summary>
        ''' Shear envelope across stages: the largest absolute factored shear at either end of each
        ''' node, with the same stage-range and node-count rules as SetEnvelopeMoments.
        ''' </summary>
        Public Sub SetEnvelopeShears(ByRef iST1 As Integer,
                                    ByRef iST2 As Integer,
                                        ByRef Vshear() As Double, ByRef OptSetUltimate As Boolean, ByRef DS As DesignSection)
            Dim iFrom As Integer = 0

            Dim iTo = Me.IsActive.GetUpperBound(0)
            If iST2 >= 0 Then iTo = iST2
            If iST1 >= 0 Then iFrom = iST1

            Dim nPoints As Integer = Me.StressPoints(iST1).PYpileRES.GetUpperBound(0)
            ReDim Vshear(nPoints)

            For si As Integer = iFrom To iTo
                Dim FT As Double = 1
                If OptSetUltimate Then
                    FT = DS.Stages(si).FS_STR_Wall
                End If
                For i As Integer = 0 To nPoints
                    ' The factor is applied before taking the absolute value, so a negative
                    ' FS_STR_Wall still gives a positive envelope.
                    Vshear(i) = Math.Max(Vshear(i), Math.Abs(Me.StressPoints(si).PYpileRES(i).VTOP_XX * FT))
                    Vshear(i) = Math.Max(Vshear(i), Math.Abs(Me.StressPoints(si).PYpileRES(i).VBOT_XX * FT))
                Next
            Next
        End Sub
        ''' <summary>
        ''' Returns a four-column table of elevation, negative moment, positive moment and shear
        ''' envelopes over stages iST1 to iST2. It has two header rows, and OPTNAME is prefixed to
        ''' the first header.
        ''' </summary>
        Public Function GenerateEnvelopeCustomTable(ByRef iST1 As Integer,
                                    ByRef iST2 As Integer,
                                    ByRef MyI As ProjectInformation, ByVal OptGenUltimate As Boolean, ByRef DS As DesignSection, Optional ByRef OPTNAME As String = "") As String(,)


            'first get number of points
            Dim myPointsMax As Integer = -1
            ' Finds the largest node upper bound in the range. Stages without node results are
            ' ignored, and -1 means no data rows.
            For i As Integer = iST1 To iST2
                If Me.StressPoints(i).PYpileRES IsNot Nothing Then
                    myPointsMax = Math.Max(myPointsMax, Me.StressPoints(i).PYpileRES.GetUpperBound(0))
                End If
            Next


            ' Two header rows plus the node rows. For example, nodes 0 to 30 give row indices 0 to
            ' 32.
            Dim Nr As Integer = 2 + myPointsMax

            Dim S(3, Nr) As String
            S(0, 0) = OPTNAME & "EL. (" & MyI.UnitL & ")" : S(1, 0) = "-Moment" : S(2, 0) = "+Moment" : S(3, 0) = "Shear"
            S(0, 1) = "(" & MyI.UnitL & ")" : S(1, 1) = "(" & MyI.UnitM & ")" : S(2, 1) = "(" & MyI.UnitM & ")" : S(3, 1) = "(" & MyI.UnitF & ")"

            If myPointsMax >= 0 Then
                Dim MNpos(myPointsMax) As Double
                Dim MNneg(myPointsMax) As Double
                Dim VS(myPointsMax) As Double
                SetEnvelopeMoments(iST1, iST2, MNneg, MNpos, OptGenUltimate, DS)
                SetEnvelopeShears(iST1, iST2, VS, OptGenUltimate, DS)

                For i As Integer = 0 To myPointsMax
                    Dim RR As Integer = 2 + i
                    ' Elevations come from stage iST1, which assumes every stage in the range
                    ' shares the same node geometry.
                    S(0, RR) = Math.Round(Me.StressPoints(iST1).Z(i), 3)
                    S(1, RR) = Math.Round(MNneg(i), MyI.RoundM)
                    S(2, RR) = Math.Round(MNpos(i), MyI.RoundM)
                    S(3, RR) = Math.Round(VS(i), MyI.RoundF)
                Next

            End If
            Return S
        End Function

        ''' <summary>
        ''' Maps a utilisation ratio to a display colour. Type picks combined, structural or
        ''' geotechnical, and StressResultB picks this stage, the stored maximum or the global
        ''' maximum.
        ''' </summary>
        Public Function SupportStressColor(ByRef MyN As Integer, ByRef Type As Integer, ByRef StressResultB As Integer) As Color
            'if type=0 -> combined stress
            'if type=1 -> structural stress
            'if type=2 -> geo stress
            'StressResultB As integer  , 0 = current
            '1=zone max
            '2=global
            Try

                Dim myCheck As Double
                Select Case Type
                    Case Is = 0
                        Select Case StressResultB
                            Case Is = 0 : myCheck = Me.StressCheck(MyN)
                            Case Is = 1 : myCheck = Me.StressCheckMax
                            Case Is = 2 : myCheck = Me.StressCheckMaxGlobal
                        End Select
                    Case Is = 1
                        Select Case StressResultB
                            Case Is = 0 : myCheck = Me.StressCheckSTR(MyN)
                            Case Is = 1 : myCheck = Me.StressCheckMaxSTR
                            Case Is = 2 : myCheck = Me.StressCheckMaxSTRGlobal
                        End Select
                    Case Is = 2
                        Select Case StressResultB
                            Case Is = 0 : myCheck = Me.StressCheckGEO(MyN)
                            Case Is = 1 : myCheck = Me.StressCheckMaxGEO
                            Case Is = 2 : myCheck = Me.StressCheckMaxGEOGlobal
                        End Select
                End Select

                ' Unmatched selector values leave myCheck at 0. An exception leaves the function
                ' result at the default Color value.
                SupportStressColor = interpolatedColor(myCheck)
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Clears all depth-capacity arrays together so Zdepth and the capacity arrays never have
        ''' different lengths.
        ''' </summary>
        Public Sub EraseDepthResults()
            Me.FdepthCOMP = Nothing
            Me.FdepthCOMP_ULT = Nothing
            Me.FdepthTEN = Nothing
            Me.FdepthTEN_ULT = Nothing
            Me.Zdepth = Nothing
        End Sub

        ''' <summary>
        ''' Grows or shrinks the five depth arrays together to upper bound i and keeps the existing
        ''' values, so depth results can be appended one index at a time.
        ''' </summary>
        Public Sub RedimPreserveDepthResults(ByRef i As Integer)
            ReDim Preserve Me.FdepthCOMP(i)
            ReDim Preserve Me.FdepthCOMP_ULT(i)
            ReDim Preserve Me.FdepthTEN(i)
            ReDim Preserve Me.FdepthTEN_ULT(i)
            ReDim Preserve Me.Zdepth(i)
        End Sub

        ''' <summary>
        ''' Largest shaft diameter along the pile, read from stage 0's stress point only.
        ''' </summary>
        Public Function GetNHpileDmax() As Double
            Dim Dmax As Double
            For i As Integer = 0 To Me.StressPoints(0).D_Shaft.GetUpperBound(0)
                Dmax = Math.Max(Dmax, Me.StressPoints(0).D_Shaft(i))
            Next
            Return Dmax

        End Function


        ''' <summary>
        ''' Summary table with one row per stage: head fixity, cyclic loading, pile response type,
        ''' and the x and y force, displacement and maximum moment at the top node.
        ''' </summary>
        Public Sub GenerateLateralPY_ResultTable(ByRef S(,) As String, ByRef DS As DesignSection)
            Dim ROW As Integer
            ' Despite the name, this is the last row index: stages 0..n land in rows 2..n+2.
            Dim Ncol As Integer = Me.IsActive.GetUpperBound(0) + 2

            ReDim S(9, Ncol)

            'STAGE
            S(0, 0) = "Stage"
            S(0, 1) = "Name"
            'Top of pile
            S(1, 0) = "Top Of"
            S(1, 1) = "pile"

            S(2, 0) = "Cyclic"
            S(2, 1) = "Conditions"
            S(3, 0) = "Pile section"
            S(3, 1) = "Response"
            S(4, 0) = "Lat. Force Fx"
            S(4, 1) = "(" & GeneralInfo.UnitF & ")"
            S(5, 0) = GREEK_DELTA & ".x"
            S(5, 1) = "(" & GeneralInfo.UnitD & ")"
            S(6, 0) = "Mx.max"
            S(6, 1) = "(" & GeneralInfo.UnitM & ")"

            S(7, 0) = "Lat. Force Fy"
            S(7, 1) = "(" & GeneralInfo.UnitF & ")"
            S(8, 0) = GREEK_DELTA & ".y"
            S(8, 1) = "(" & GeneralInfo.UnitD & ")"
            S(9, 0) = "My.max"
            S(9, 1) = "(" & GeneralInfo.UnitM & ")"

            ' Every stage must have node results, because node 0 of each is read without a check.
            For i As Integer = 0 To Me.IsActive.GetUpperBound(0)
                ROW = i + 2
                S(0, ROW) = DS.Stages(i).Name
                Dim mys As String
                mys = "Free"
                ' Head fixity, cycle count and nonlinearity come from each stage's lateral
                ' assumptions, not from computed results.
                If DS.Stages(i).HelicalSettings.LateralAssume.HeadIsFixedForRotation = True Then
                    mys = "Fixed"
                End If
                S(1, ROW) = mys

                mys = "No"
                If DS.Stages(i).HelicalSettings.LateralAssume.IsCyclicLoading = True Then
                    mys = DS.Stages(i).HelicalSettings.LateralAssume.NoCycles & " cycles"
                End If
                S(2, ROW) = mys

                mys = "Elastic"
                If DS.Stages(i).HelicalSettings.LateralAssume.NonLinearPile = True Then
                    mys = "Nonlinear"
                End If

                S(3, ROW) = mys


                ' The top node's bottom-end shear is used as the applied lateral force.
                S(4, ROW) = Math.Round(Me.StressPoints(i).PYpileRES(0).VBOT_XX, Project3D.GeneralInfo.RoundF)
                S(5, ROW) = Math.Round(Me.StressPoints(i).PYpileRES(0).DX, Project3D.GeneralInfo.RoundDX)

                ' Maximum absolute moment over the whole pile, not just at the head.
                Dim myMx As Double = ReturnMaxLatMoment(i)
                S(6, ROW) = Math.Round(myMx, Project3D.GeneralInfo.RoundM)

                S(7, ROW) = Math.Round(Me.StressPoints(i).PYpileRES(0).VBOT_YY, Project3D.GeneralInfo.RoundF)
                S(8, ROW) = Math.Round(Me.StressPoints(i).PYpileRES(0).DY, Project3D.GeneralInfo.RoundDX)

                Dim myMy As Double = ReturnMaxLatMomentYY(i)
                S(9, ROW) = Math.Round(myMy, Project3D.GeneralInfo.RoundM)

            Next

        End Sub

        ''' <summary>
        ''' Writes the push-over curve of one stage as rows of point index, displacement, force and
        ''' maximum moment. When the stage has no push-over points, S is left exactly as passed in.
        ''' </summary>
        Public Sub GenerateLateralPY_PushOverTable(ByRef S(,) As String, ByRef LatR As LateralPileStagePYresults)

            Dim Flat() As Double
            Dim Mlat() As Double
            Dim Dx() As Double
            ' Values are first copied into local arrays and then rounded into the table.
            If LatR.PY IsNot Nothing Then
                Dim n As Integer = LatR.PY.GetUpperBound(0)
                ReDim Flat(n)
                ReDim Mlat(n)
                ReDim Dx(n)

                For i As Integer = 0 To n
                    Flat(i) = LatR.PY(i).Fx
                    Dx(i) = LatR.PY(i).DX
                    Mlat(i) = LatR.PY(i).M
                Next

                ' Two header rows plus one row per push-over point.
                ReDim S(3, n + 2)

                S(0, 0) = "Point"
                S(0, 1) = " "

                S(1, 0) = "Dx"
                S(1, 1) = "(" & GeneralInfo.UnitD & ")"

                S(2, 0) = "Lat. Force"
                S(2, 1) = "(" & GeneralInfo.UnitF & ")"

                S(3, 0) = "Max. Moment"
                S(3, 1) = "(" & GeneralInfo.UnitM & ")"

                Dim ROW As Integer
                For i As Integer = 0 To n
                    ROW = i + 2
                    S(0, ROW) = i
                    S(1, ROW) = Math.Round(Dx(i), Project3D.GeneralInfo.RoundDX)
                    S(2, ROW) = Math.Round(Flat(i), Project3D.GeneralInfo.RoundF)
                    S(3, ROW) = Math.Round(Mlat(i), Project3D.GeneralInfo.RoundM)

                Next

            End If


        End Sub
        ''' <summary>
        ''' Full node-by-node table for one set of node results in both bending planes, with
        ''' coordinates, moments, shears, displacements, reactions, rotations and stiffness.
        ''' </summary>
        Public Sub GenerateLateralResultTableForSingleLoad(ByRef S(,) As String, ByRef P() As PYpileResult)
            If P IsNot Nothing Then
                Dim n As Integer = P.GetUpperBound(0)
                ' 19 columns. Rows 0 and 1 hold names and units, and nodes start at row 2.
                ReDim S(18, n + 2)
                S(0, 0) = "Node" : S(1, 0) = "El." : S(2, 0) = "x" : S(3, 0) = "Mtop.xx" : S(4, 0) = "Mbot.xx" : S(5, 0) = "Vtop.xx" : S(6, 0) = "Vbot.xx" : S(7, 0) = GREEK_DELTA & "x" : S(8, 0) = "Rxx" : S(9, 0) = GREEK_THETA & ".x" : S(10, 0) = "Mtop.yy" : S(11, 0) = "Mbot.yy" : S(12, 0) = "Vtop.yy" : S(13, 0) = "Vbot.yy" : S(14, 0) = GREEK_DELTA & "y" : S(15, 0) = "Ryy" : S(16, 0) = GREEK_THETA & ".y" : S(17, 0) = "EI" : S(18, 0) = "k"
                S(0, 1) = "No." : S(1, 1) = "(" & GeneralInfo.UnitL & ")" : S(2, 1) = "(" & GeneralInfo.UnitL & ")" : S(3, 1) = "(" & GeneralInfo.UnitM & ")" : S(4, 1) = "(" & GeneralInfo.UnitM & ")" : S(5, 1) = "(" & GeneralInfo.UnitF & ")" : S(6, 1) = "(" & GeneralInfo.UnitF & ")" : S(7, 1) = "(" & GeneralInfo.UnitD & ")" : S(8, 1) = "(" & GeneralInfo.UnitF & "/" & GeneralInfo.UnitL & ")" : S(9, 1) = "(deg)" : S(10, 1) = "(" & GeneralInfo.UnitM & ")" : S(11, 1) = "(" & GeneralInfo.UnitM & ")" : S(12, 1) = "(" & GeneralInfo.UnitF & ")" : S(13, 1) = "(" & GeneralInfo.UnitF & ")" : S(14, 1) = "(" & GeneralInfo.UnitD & ")" : S(15, 1) = "(" & GeneralInfo.UnitF & "/" & GeneralInfo.UnitL & ")" : S(16, 1) = "(deg)" : S(17, 1) = "(" & GeneralInfo.UnitE & "*" & GeneralInfo.UnitI & ")" : S(18, 1) = "(" & 1 & "*" & GeneralInfo.UnitL & ")"

                For i As Integer = 0 To n
                    Dim ROW As Integer = i + 2
                    S(0, ROW) = i
                    ' Coordinates come from stage 0's stress point whatever array P was passed, so
                    ' P must have the same node layout.
                    S(1, ROW) = Math.Round(Me.StressPoints(0).Z(i), 3)
                    S(2, ROW) = Math.Round(Me.StressPoints(0).X(i), 3)
                    S(3, ROW) = Math.Round(P(i).MTOP_XX, Project3D.GeneralInfo.RoundM)
                    S(4, ROW) = Math.Round(P(i).MBOT_XX, Project3D.GeneralInfo.RoundM)
                    S(5, ROW) = Math.Round(P(i).VTOP_XX, Project3D.GeneralInfo.RoundF + 1)
                    S(6, ROW) = Math.Round(P(i).VBOT_XX, Project3D.GeneralInfo.RoundF + 1)
                    S(7, ROW) = Math.Round(P(i).DX, Project3D.GeneralInfo.RoundDX)
                    S(8, ROW) = Math.Round(P(i).HReaction_XX, Project3D.GeneralInfo.RoundF + 1)
                    ' Rotations RX and RY are converted to degrees by DEG, matching the (deg) unit
                    ' headers.
                    S(9, ROW) = Math.Round(DEG(P(i).RX), 3)


                    S(10, ROW) = Math.Round(P(i).MTOP_YY, Project3D.GeneralInfo.RoundM)
                    S(11, ROW) = Math.Round(P(i).MBOT_YY, Project3D.GeneralInfo.RoundM)
                    S(12, ROW) = Math.Round(P(i).VTOP_YY, Project3D.GeneralInfo.RoundF + 1)
                    S(13, ROW) = Math.Round(P(i).VBOT_YY, Project3D.GeneralInfo.RoundF + 1)
                    S(14, ROW) = Math.Round(P(i).DY, Project3D.GeneralInfo.RoundDX)
                    S(15, ROW) = Math.Round(P(i).HReaction_YY, Project3D.GeneralInfo.RoundF + 1)
                    S(16, ROW) = Math.Round(DEG(P(i).RY), 3)


                    ' Columns 17 and 18 take EI and THETA from the node result.
                    S(17, ROW) = Math.Round(P(i).EI, Project3D.GeneralInfo.RoundF + 1)
                    S(18, ROW) = Math.Round(P(i).THETA, 5)

                Next

            End If
        End Sub

        ''' <summary>
        ''' Largest absolute x-x moment in the stage. On any error, for example missing node
        ''' results, the maximum found so far is returned, which is 0 if the error came first.
        ''' </summary>
        Public Function ReturnMaxLatMoment(ByRef MyN As Integer) As Double
            Dim Mmax As Double = 0
            ' Error handling jumps to the Return, so this function never throws.
            On Error GoTo L0
            For i As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(i).MBOT_XX))
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(i).MTOP_XX))
            Next
L0:
            Return Mmax
        End Function

        ''' <summary>
        ''' y-y counterpart of ReturnMaxLatMoment with the same error fallback.
        ''' </summary>
        Public Function ReturnMaxLatMomentYY(ByRef MyN As Integer) As Double
            Dim Mmax As Double = 0
            On Error GoTo L0
            For i As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(i).MBOT_YY))
                Mmax = Math.Max(Mmax, Math.Abs(Me.StressPoints(MyN).PYpileRES(i).MTOP_YY))
            Next
L0:
            Return Mmax
        End Function

        ''' <summary>
        ''' Largest plan-resultant moment in the stage, checking both segment ends. Errors return
        ''' the value reached so far.
        ''' </summary>
        Public Function ReturnMaxLatMomentComb(ByRef MyN As Integer) As Double
            Dim Mmax As Double = 0
            On Error GoTo L0
            For i As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                Mmax = Math.Max(Mmax, Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(i).MBOT_YY, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(i).MBOT_XX, 2)))
                Mmax = Math.Max(Mmax, Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(i).MTOP_YY, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(i).MTOP_XX, 2)))
            Next
L0:
            Return Mmax
        End Function

        ''' <summary>
        ''' Recomputes the governing lateral values in x, then y, then combined. The combined pass
        ''' reads only node results, so the order does not affect it.
        ''' </summary>
        Public Sub UpdateAlllateralReported(ByRef DS As DesignSection, ByRef IgnorePushOver As Boolean)
            UpdateLateralCriticalDX(DS, IgnorePushOver)
            UpdateLateralCriticalDY(DS, IgnorePushOver)
            UpdateLateralCriticalDcomb()
        End Sub

        ''' <summary>
        ''' When the analysis is displacement-controlled (AnalysisType 1) and reporting at a set
        ''' displacement is requested, each stage's push-over curve is read at LA.DXreport and the
        ''' lowest force governs. Otherwise the values from UpdateLateralCriticalDX are used.
        ''' </summary>
        Public Sub UpdateLateralReportedDX(ByRef LA As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByRef DS As DesignSection, ByRef IgnorePushOver As Boolean)
            ' Any other combination falls through to UpdateLateralCriticalDX at the Else.
            If LA.AnalysisType = 1 And LA.ReportAtDXlevel = True Then

                Dim Mtemp() As Double
                Dim Ftemp() As Double
                Dim Dxtemp() As Double
                ' Absolute values are used, so curves pushed in the negative direction can be read
                ' with a positive target displacement.
                Me.PassPushOverResultsToArrays(Me.LateralPY(0), Mtemp, Ftemp, Dxtemp, True)


                Dim F As Double

                ' Stage 0 supplies the starting critical force and moment at the target
                ' displacement.
                Find_VALatX(Dxtemp, Ftemp, LA.DXreport, Me.LateralCritical.Fx)

                Find_VALatX(Dxtemp, Mtemp, LA.DXreport, Me.LateralCritical.M)

                Me.LateralCritical.DX = LA.DXreport


                ' The stage's reported values are set to the target displacement, not the node
                ' displacement.
                Me.LateralPY(0).FXreport = Me.LateralCritical.Fx
                Me.LateralPY(0).Mreport = Me.LateralCritical.M
                Me.LateralPY(0).DXreport = Me.LateralCritical.DX

                If Me.IsActive.GetUpperBound(0) > 0 Then

                    ' Later stages are compared with stage 0 and with each other. A smaller force
                    ' at the same displacement replaces the critical force and its moment.
                    For i As Integer = 1 To Me.IsActive.GetUpperBound(0)

                        Me.PassPushOverResultsToArrays(Me.LateralPY(i), Mtemp, Ftemp, Dxtemp, True)

                        Find_VALatX(Dxtemp, Ftemp, LA.DXreport, F)

                        Me.LateralPY(i).FXreport = F
                        Find_VALatX(Dxtemp, Ftemp, LA.DXreport, Me.LateralPY(i).FXreport)

                        Find_VALatX(Dxtemp, Mtemp, LA.DXreport, Me.LateralPY(i).Mreport)

                        ' Worked: forces 30, 25 and 28 at the target displacement make stage 1
                        ' critical with Fx = 25. The DX stays at the target.
                        If F < Me.LateralCritical.Fx Then
                            Find_VALatX(Dxtemp, Mtemp, LA.DXreport, Me.LateralCritical.M)
                            Me.LateralCritical.Fx = F
                        End If

                    Next

                End If
                Exit Sub
            Else
                ' Force-controlled analyses, or those not reporting at a set displacement, use the
                ' node-based search.
                Me.UpdateLateralCriticalDX(DS, IgnorePushOver)
            End If
        End Sub

        ''' <summary>
        ''' Picks the governing x-x lateral state from the top node of each stage and records each
        ''' stage's reported force, moment and displacement.
        ''' </summary>
        Public Sub UpdateLateralCriticalDX(ByRef DS As DesignSection, ByRef IgnorePushOver As Boolean)
            'INITIALIZE RESULTS
            Me.LateralCritical.DX = Me.StressPoints(0).PYpileRES(0).DX
            ' Force and moment are stored as magnitudes. Stage 0 seeds the search.
            Me.LateralCritical.Fx = Math.Abs(Me.StressPoints(0).PYpileRES(0).VBOT_XX)
            Me.LateralCritical.M = ReturnMaxLatMoment(0)

            ' Stage 0's report values are written here because the loop below starts at stage 1.
            Me.LateralPY(0).FXreport = Me.LateralCritical.Fx
            Me.LateralPY(0).Mreport = Me.LateralCritical.M
            Me.LateralPY(0).DXreport = Me.LateralCritical.DX

            ' A single-stage run keeps the stage-0 values as critical.
            If Me.IsActive.GetUpperBound(0) > 0 Then

                For i As Integer = 1 To Me.IsActive.GetUpperBound(0)

                    'CHECK CRITICAL LATERAL FORCE FOR ANY APPLIED LATERAL DX.
                    'STAGE n is critical if Fn < Fn-1 AND  DXn < DXn-1
                    'the actual critical state is stage (n-1)

                    If IgnorePushOver Then
                        If Math.Abs(Me.LateralCritical.Fx) < Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_XX) Then
                            Me.LateralCritical.DX = Math.Abs(Me.StressPoints(i).PYpileRES(0).DX)
                            Me.LateralCritical.Fx = Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_XX)
                            Me.LateralCritical.M = ReturnMaxLatMoment(i)
                        End If
                        ' With IgnorePushOver, the largest force governs whatever the analysis
                        ' type, and the per-type selection is skipped.
                        GoTo L0

                    End If

                    ' The governing rule depends on how each stage was loaded: by force, where the
                    ' largest displacement governs, or by displacement, where the largest force
                    ' governs.
                    Select Case DS.Stages(i).HelicalSettings.LateralAssume.AnalysisType
                        Case Is = 0 'FIXED FORCE
                            ' Fixed-force stage: a larger head displacement makes it critical. For
                            ' example, 12 against 9 replaces the critical state.
                            If Math.Abs(Me.LateralCritical.DX) < Math.Abs(Me.StressPoints(i).PYpileRES(0).DX) Then
                                Me.LateralCritical.DX = Math.Abs(Me.StressPoints(i).PYpileRES(0).DX)
                                Me.LateralCritical.Fx = Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_XX)
                                Me.LateralCritical.M = ReturnMaxLatMoment(i)
                            End If
                        Case Is = 1 'fixed displacement
                            ' Fixed-displacement stage: a larger head force makes it critical.
                            If Math.Abs(Me.LateralCritical.Fx) < Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_XX) Then
                                Me.LateralCritical.DX = Math.Abs(Me.StressPoints(i).PYpileRES(0).DX)
                                Me.LateralCritical.Fx = Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_XX)
                                Me.LateralCritical.M = ReturnMaxLatMoment(i)
                            End If
                    End Select

L0:
                    ' Every stage's report values are set from its own top node, whether or not it
                    ' became critical.
                    Me.LateralPY(i).FXreport = Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_XX)
                    Me.LateralPY(i).Mreport = ReturnMaxLatMoment(i)
                    Me.LateralPY(i).DXreport = Math.Abs(Me.StressPoints(i).PYpileRES(0).DX)

                Next

            End If

        End Sub

        ''' <summary>
        ''' y-y counterpart of UpdateLateralReportedDX. It reads LateralPY_YY at LA.DXreport and
        ''' keeps the lowest force, and falls back to UpdateLateralCriticalDY otherwise.
        ''' </summary>
        Public Sub UpdateLateralReportedDY(ByRef LA As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByRef DS As DesignSection, ByRef IgnorePushOver As Boolean)
            If LA.AnalysisType = 1 And LA.ReportAtDXlevel = True Then

                Dim Mtemp() As Double
                Dim Ftemp() As Double
                Dim Dxtemp() As Double
                Me.PassPushOverResultsToArrays(Me.LateralPY_YY(0), Mtemp, Ftemp, Dxtemp, True)


                Dim F As Double

                Find_VALatX(Dxtemp, Ftemp, LA.DXreport, Me.LateralCritical_YY.Fx)

                Find_VALatX(Dxtemp, Mtemp, LA.DXreport, Me.LateralCritical_YY.M)

                Me.LateralCritical_YY.DX = LA.DXreport


                Me.LateralPY_YY(0).FXreport = Me.LateralCritical_YY.Fx
                Me.LateralPY_YY(0).Mreport = Me.LateralCritical_YY.M
                Me.LateralPY_YY(0).DXreport = Me.LateralCritical_YY.DX

                If Me.IsActive.GetUpperBound(0) > 0 Then

                    For i As Integer = 1 To Me.IsActive.GetUpperBound(0)

                        Me.PassPushOverResultsToArrays(Me.LateralPY_YY(i), Mtemp, Ftemp, Dxtemp, True)

                        Find_VALatX(Dxtemp, Ftemp, LA.DXreport, F)

                        Me.LateralPY_YY(i).FXreport = F
                        Find_VALatX(Dxtemp, Ftemp, LA.DXreport, Me.LateralPY_YY(i).FXreport)

                        Find_VALatX(Dxtemp, Mtemp, LA.DXreport, Me.LateralPY_YY(i).Mreport)

                        If F < Me.LateralCritical_YY.Fx Then
                            Find_VALatX(Dxtemp, Mtemp, LA.DXreport, Me.LateralCritical_YY.M)
                            Me.LateralCritical_YY.Fx = F
                        End If

                    Next

                End If
                Exit Sub
            Else
                Me.UpdateLateralCriticalDY(DS, IgnorePushOver)
            End If
        End Sub
        ''' <summary>
        ''' y-y counterpart of UpdateLateralCriticalDX. It reads DY and VBOT_YY and stores them in
        ''' the DX and Fx fields of LateralCritical_YY and LateralPY_YY.
        ''' </summary>
        Public Sub UpdateLateralCriticalDY(ByRef DS As DesignSection, ByRef IgnorePushOver As Boolean)
            'INITIALIZE RESULTS
            Me.LateralCritical_YY.DX = Me.StressPoints(0).PYpileRES(0).DY
            Me.LateralCritical_YY.Fx = Math.Abs(Me.StressPoints(0).PYpileRES(0).VBOT_YY)
            Me.LateralCritical_YY.M = ReturnMaxLatMomentYY(0)

            Me.LateralPY_YY(0).FXreport = Me.LateralCritical_YY.Fx
            Me.LateralPY_YY(0).Mreport = Me.LateralCritical_YY.M
            Me.LateralPY_YY(0).DXreport = Me.LateralCritical_YY.DX

            If Me.IsActive.GetUpperBound(0) > 0 Then

                For i As Integer = 1 To Me.IsActive.GetUpperBound(0)

                    'CHECK CRITICAL LATERAL FORCE FOR ANY APPLIED LATERAL DX.
                    'STAGE n is critical if Fn < Fn-1 AND  DXn < DXn-1
                    'the actual critical state is stage (n-1)

                    If IgnorePushOver Then
                        ' As in the x-x routine, IgnorePushOver makes the largest force govern for
                        ' every stage.
                        If Math.Abs(Me.LateralCritical_YY.Fx) < Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_YY) Then
                            Me.LateralCritical_YY.DX = Math.Abs(Me.StressPoints(i).PYpileRES(0).DY)
                            Me.LateralCritical_YY.Fx = Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_YY)
                            Me.LateralCritical_YY.M = ReturnMaxLatMomentYY(i)
                        End If
                        GoTo L0

                    End If


                    Select Case DS.Stages(i).HelicalSettings.LateralAssume.AnalysisType
                        Case Is = 0 'FIXED FORCE
                            If Math.Abs(Me.LateralCritical_YY.DX) < Math.Abs(Me.StressPoints(i).PYpileRES(0).DY) Then
                                Me.LateralCritical_YY.DX = Math.Abs(Me.StressPoints(i).PYpileRES(0).DY)
                                Me.LateralCritical_YY.Fx = Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_YY)
                                Me.LateralCritical_YY.M = ReturnMaxLatMomentYY(i)
                            End If
                        Case Is = 1 'fixed displacement
                            If Math.Abs(Me.LateralCritical_YY.Fx) < Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_YY) Then
                                Me.LateralCritical_YY.DX = Math.Abs(Me.StressPoints(i).PYpileRES(0).DY)
                                Me.LateralCritical_YY.Fx = Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_YY)
                                Me.LateralCritical_YY.M = ReturnMaxLatMomentYY(i)
                            End If
                    End Select
L0:
                    Me.LateralPY_YY(i).FXreport = Math.Abs(Me.StressPoints(i).PYpileRES(0).VBOT_YY)
                    Me.LateralPY_YY(i).Mreport = ReturnMaxLatMomentYY(i)
                    Me.LateralPY_YY(i).DXreport = Math.Abs(Me.StressPoints(i).PYpileRES(0).DY)
                Next

            End If
        End Sub

        ''' <summary>
        ''' When reporting at a set displacement under displacement control, the combined critical
        ''' values are left unchanged. Otherwise they are recomputed.
        ''' </summary>
        Public Sub UpdateLateralReportedCombined(ByRef LA As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions)
            ' Same test as UpdateLateralReportedDX uses to choose its curve lookup.
            If LA.AnalysisType = 1 And LA.ReportAtDXlevel = True Then
                Exit Sub
            End If
            Me.UpdateLateralCriticalDcomb()
        End Sub

        ''' <summary>
        ''' Combined lateral critical values. Each of displacement, force and moment is the largest
        ''' plan resultant over all stages, taken independently, so the three may come from
        ''' different stages.
        ''' </summary>
        Public Sub UpdateLateralCriticalDcomb()
            'INITIALIZE RESULTS
            Me.LateralCritical_COMB.DX = Math.Sqrt(Math.Pow(Me.StressPoints(0).PYpileRES(0).DX, 2) + Math.Pow(Me.StressPoints(0).PYpileRES(0).DY, 2))
            ' Resultant of the top node's x and y shears. For example, 3 and 4 give 5.
            Me.LateralCritical_COMB.Fx = Math.Sqrt(Math.Pow(Me.StressPoints(0).PYpileRES(0).VBOT_YY, 2) + Math.Pow(Me.StressPoints(0).PYpileRES(0).VBOT_XX, 2))
            Me.LateralCritical_COMB.M = ReturnMaxLatMomentComb(0)

            If Me.IsActive.GetUpperBound(0) > 0 Then

                For i As Integer = 1 To Me.IsActive.GetUpperBound(0)

                    ' Each quantity is maxed on its own, unlike the x-x and y-y routines, which
                    ' take the whole state from one governing stage.
                    Me.LateralCritical_COMB.DX = Math.Max(Me.LateralCritical_COMB.DX, Math.Sqrt(Math.Pow(Me.StressPoints(i).PYpileRES(0).DX, 2) + Math.Pow(Me.StressPoints(i).PYpileRES(0).DY, 2)))
                    Me.LateralCritical_COMB.Fx = Math.Max(Me.LateralCritical_COMB.Fx, Math.Sqrt(Math.Pow(Me.StressPoints(i).PYpileRES(0).VBOT_YY, 2) + Math.Pow(Me.StressPoints(i).PYpileRES(0).VBOT_XX, 2)))
                    Me.LateralCritical_COMB.M = Math.Max(Me.LateralCritical_COMB.M, ReturnMaxLatMomentComb(i))

                Next

            End If
        End Sub

        ''' <summary>
        ''' Pass results to array for finding values
        ''' </summary>
        ''' <param name="LatR"></param>
        ''' <param name="Mtemp"></param>
        ''' <param name="Ftemp"></param>
        ''' <param name="DXtemp"></param>
        ''' <param name="OptForceABS"></param>
        ''' <remarks></remarks>
        Public Sub PassPushOverResultsToArrays(ByRef LatR As LateralPileStagePYresults, ByRef Mtemp() As Double, ByRef Ftemp() As Double, ByRef DXtemp() As Double, ByVal OptForceABS As Boolean)
            ' Output arrays are resized to the push-over point count, so their previous contents
            ' are discarded. LatR.PY must not be Nothing.
            Dim N As Integer = LatR.PY.GetUpperBound(0)
            ReDim Mtemp(N)
            ReDim Ftemp(N)
            ReDim DXtemp(N)

            ' With OptForceABS, all three series are stored as magnitudes, so negative-direction
            ' curves can be looked up with positive targets.
            If OptForceABS Then
                For n1 As Integer = 0 To N
                    Mtemp(n1) = Math.Abs(LatR.PY(n1).M)
                    DXtemp(n1) = Math.Abs(LatR.PY(n1).DX)
                    Ftemp(n1) = Math.Abs(LatR.PY(n1).Fx)
                Next

                Exit Sub
            End If

            For n1 As Integer = 0 To N
                Mtemp(n1) = LatR.PY(n1).M
                DXtemp(n1) = LatR.PY(n1).DX
                Ftemp(n1) = LatR.PY(n1).Fx
            Next

        End Sub
        ''' <summary>
        ''' Settlement-based capacity table for support iH, with ultimate and design capacity and
        ''' their settlements per stage. When no stage has a positive PallGEO, S stays Nothing.
        ''' </summary>
        Public Sub GenerateSummaryPYresponse(ByRef S(,) As String, ByRef Supports As List(Of Pile), ByRef iH As Integer, ByRef Nstages As Integer)
            S = Nothing
            'create table for capacity results


            Dim Togen As Integer = Nstages
            Dim myOK As Boolean
            ' Scans for any stage with a positive design capacity before building the table.
            If Supports(iH).MyRes.PYcriteria IsNot Nothing Then
                For i As Integer = 0 To Supports(iH).MyRes.PYcriteria.GetUpperBound(0)
                    If Supports(iH).MyRes.PYcriteria(i).PallGEO > 0 Then
                        myOK = True
                        Exit For
                    End If
                Next
            End If

            Dim N As Integer
            If myOK Then

                ' Rows run from 0 to Nstages+2, so PYcriteria must have at least Nstages+1
                ' entries.
                ReDim S(4, Togen + 2)
                S(0, 0) = "Stage" : S(0, 1) = "Name"
                S(1, 0) = "Ult. capacity" : S(1, 1) = "(" & GeneralInfo.UnitF & ")"
                S(2, 0) = "Settlement @ult. cap." : S(2, 1) = "(" & GeneralInfo.UnitD & ")"
                S(3, 0) = "Design capacity" : S(3, 1) = "(" & GeneralInfo.UnitF & ")"
                S(4, 0) = "Settlement @des. cap." : S(4, 1) = "(" & GeneralInfo.UnitD & ")"
                For i As Integer = 0 To Togen
                    N = i + 2
                    S(0, N) = "Stage " & i
                    ' Stages without a positive ultimate capacity show N/A in all four value
                    ' columns.
                    If Supports(iH).MyRes.PYcriteria(i).PultGEO > 0.0# Then
                        S(1, N) = Math.Round(Supports(iH).MyRes.PYcriteria(i).PultGEO, Project3D.GeneralInfo.RoundF)
                        S(2, N) = Math.Round(Supports(iH).MyRes.PYcriteria(i).yUltGEO, Project3D.GeneralInfo.RoundDX)

                        S(3, N) = Math.Round(Supports(iH).MyRes.PYcriteria(i).PallGEO, Project3D.GeneralInfo.RoundF)
                        S(4, N) = Math.Round(Supports(iH).MyRes.PYcriteria(i).yALLGEO, Project3D.GeneralInfo.RoundDX)
                    Else
                        ' Loops from column 1 to the last column, so the stage label in column 0
                        ' is kept.
                        For j As Integer = 1 To S.GetUpperBound(0)
                            S(j, N) = "N/A"

                        Next
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Lists the points of one load-settlement curve. A curve with no loads gives the two
        ''' header rows only.
        ''' </summary>
        Public Sub GenerateSummaryPYdata(ByRef S(,) As String, ByRef PY As PYresponse)
            'create table for capacity results

            Dim N As Integer
            ' When P is Nothing, N = -1 and S spans header rows 0 and 1 only.
            If PY.P Is Nothing Then
                N = -1
            Else
                N = PY.P.GetUpperBound(0)
            End If

            ' y is read with the same index as P, so the two arrays must have equal length.
            ReDim S(2, N + 2)
            S(0, 0) = "Point" : S(0, 1) = " "
            S(1, 0) = "Load P" : S(1, 1) = "(" & GeneralInfo.UnitF & ")"
            S(2, 0) = "Settlement y" : S(2, 1) = "(" & GeneralInfo.UnitD & ")"

            If N >= 0 Then
                Dim ROW As Integer
                For i As Integer = 0 To N
                    ROW = i + 2
                    S(0, ROW) = i
                    S(1, ROW) = Math.Round(PY.P(i), Project3D.GeneralInfo.RoundF)
                    S(2, ROW) = Math.Round(PY.y(i), Project3D.GeneralInfo.RoundDX)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Table of settlement-criteria results with one row per stage. An active ultimate
        ''' criterion gives four columns (Pult, Yult, Pdes, Ydes), and any other active criterion
        ''' gives one N/A column.
        ''' </summary>
        Public Sub GenerateSummaryTablePYcriteria(ByRef S(,) As String, ByRef PS() As MOD_Pile_Settlement_Acceptance.PileSettlementAcceptance, ByRef DS As DesignSection)
            S = Nothing
            If PS Is Nothing Then Exit Sub

            'Get COUNT OF ACTIVE CRITERIA
            Dim pMax As Integer = PS.GetUpperBound(0)
            Dim Ncol As Integer

            'COUNT USED CRITERIA
            Dim cs As Integer = 0
            ' Counts value columns. For example, two active criteria, one of them ultimate, give 4
            ' + 1 = 5, so S has columns 0 to 5.
            For i As Integer = 0 To pMax
                If PS(i).IsActive = True Then
                    If PS(i).IsUltimateCriterion = True Then
                        cs += 4
                    Else : cs += 1
                    End If
                End If
            Next

            ' Stage rows follow PYcriteria, so DS.Stages must hold at least that many stages.
            Ncol = Me.PYcriteria.GetUpperBound(0)
            ' S was set to Nothing above, so ReDim Preserve just allocates here.
            ReDim Preserve S(cs, Ncol + 2)
            S(0, 0) = "Stage" : S(0, 1) = "Name"

            'now loop through all active criteria
            cs = 0

            ' Header pass. The column counter must advance in the same order as the data pass
            ' below, or values would land under the wrong criterion.
            For i As Integer = 0 To pMax

                If PS(i).IsActive = True Then

                    If PS(i).IsUltimateCriterion = True Then
                        cs += 1
                        S(cs, 0) = PS(i).Name
                        S(cs, 1) = "Pult (" & DS.ProjectInfo.UnitF & ")"

                        cs += 1
                        S(cs, 0) = PS(i).Name
                        S(cs, 1) = "Yult (" & DS.ProjectInfo.UnitD & ")"


                        cs += 1
                        S(cs, 0) = PS(i).Name
                        S(cs, 1) = "Pdes (" & DS.ProjectInfo.UnitF & ")"

                        cs += 1
                        S(cs, 0) = PS(i).Name
                        S(cs, 1) = "Ydes (" & DS.ProjectInfo.UnitD & ")"

                    Else
                        cs += 1
                        S(cs, 0) = PS(i).Name
                        S(cs, 1) = "P method"

                    End If
                End If
            Next

            ' Data pass. The criterion index j addresses the per-criterion arrays sized in
            ' Redim_ResultsNstages.
            For i As Integer = 0 To Ncol
                Dim R As Integer = i + 2
                S(0, R) = DS.Stages(i).Name
                cs = 0
                'now loop through all active criteria
                For j As Integer = 0 To pMax

                    If PS(j).IsActive Then
                        If PS(j).IsUltimateCriterion Then
                            cs += 1
                            ' Inactive criteria are skipped in both passes, yet their slots still
                            ' exist in the per-criterion arrays, which is why the index is j and
                            ' not cs.
                            S(cs, R) = Math.Round(Me.PYcriteria(i).Pult(j), DS.ProjectInfo.RoundF)

                            cs += 1
                            S(cs, R) = Math.Round(Me.PYcriteria(i).yUlt(j), DS.ProjectInfo.RoundDX)

                            cs += 1
                            S(cs, R) = Math.Round(Me.PYcriteria(i).Pall(j), DS.ProjectInfo.RoundF)

                            cs += 1
                            S(cs, R) = Math.Round(Me.PYcriteria(i).yAll(j), DS.ProjectInfo.RoundDX)

                        Else
                            cs += 1
                            S(cs, R) = "N/A"

                        End If
                    End If
                Next

            Next

        End Sub

        ''' <summary>
        ''' Fills the derived resultant fields of every node of every stage from its x-x and y-y
        ''' components. Stages without node results are skipped.
        ''' </summary>
        Public Sub SetCombinedStressPointResults()
            If Me.StressPoints Is Nothing Then Exit Sub
            For MyN As Integer = 0 To Me.StressPoints.GetUpperBound(0)
                If Me.StressPoints(MyN).PYpileRES IsNot Nothing Then
                    For js As Integer = 0 To Me.StressPoints(MyN).PYpileRES.GetUpperBound(0)
                        ' Each resultant is Sqrt(XX^2 + YY^2). For example, DX = 0.3 and DY = 0.4
                        ' give DxMax = 0.5.
                        Me.StressPoints(MyN).PYpileRES(js).DxMax = Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(js).DX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(js).DY, 2))
                        Me.StressPoints(MyN).PYpileRES(js).MBOT_COMB = Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(js).MBOT_XX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(js).MBOT_YY, 2))
                        Me.StressPoints(MyN).PYpileRES(js).MTOP_COMB = Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(js).MTOP_XX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(js).MTOP_YY, 2))
                        Me.StressPoints(MyN).PYpileRES(js).VTOP_COMB = Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(js).VTOP_XX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(js).VTOP_YY, 2))
                        Me.StressPoints(MyN).PYpileRES(js).VBOT_COMB = Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(js).VBOT_XX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(js).VBOT_YY, 2))
                        Me.StressPoints(MyN).PYpileRES(js).HReaction_COMB = Math.Sqrt(Math.Pow(Me.StressPoints(MyN).PYpileRES(js).HReaction_XX, 2) + Math.Pow(Me.StressPoints(MyN).PYpileRES(js).HReaction_YY, 2))
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the index just above the first point with positive vertical effective stress,
        ''' clamped to 0. When no such point exists, it returns 0.
        ''' </summary>
        Public Function FindPointIndexAtGround(ByRef MyN As Integer) As Integer
            For i As Integer = 0 To Me.StressPoints(MyN).SVeff.GetUpperBound(0)
                ' Worked: SVeff = [0, 0, 3.2, ...] finds i = 2 and returns 1.
                If Me.StressPoints(MyN).SVeff(i) > 0 Then Return Math.Max(i - 1, 0)
            Next
            Return 0
        End Function

        Public Function FindPointIndexFromTop(ByRef MyN As Integer, ByRef L As Double) As Integer

            If Me.StressPoints Is Nothing Then Return -1
            If Me.StressPoints(MyN).Z Is Nothing Then Return -1
            Dim Np As Integer = Me.StressPoints(MyN).Z.GetUpperBound(0)
            If Np < 0 Then Return -1

            Dim D(Np) As Double
            For i As Integer = 0 To Np
                ' For example, points at Z = 0, -1, -2 with constant X and Y and L = 1.5 give
                ' distances 0, 1, 2, so the result is 2.
                D(i) = Math.Sqrt(Math.Pow(Me.StressPoints(MyN).X(0) - Me.StressPoints(MyN).X(i), 2) + Math.Pow(Me.StressPoints(MyN).Y(0) - Me.StressPoints(MyN).Y(i), 2) + Math.Pow(Me.StressPoints(MyN).Z(0) - Me.StressPoints(MyN).Z(i), 2))
                If D(i) >= L Then
                    Return i
                End If
            Next

            Return -1

        End Function


        ''' <summary>
        ''' Copies one stage's results from this object into h at the same stage index. Stress
        ''' points and criteria arrays are deep-copied, so h does not share them.
        ''' </summary>
        Public Sub CopyStageResults(ByRef h As HelicalPileResults, ByRef MyN As Integer)

            ' Any failing assignment, for example an unsized destination array, is skipped and the
            ' copy continues with the next line.
            On Error Resume Next
            h.IsActive(MyN) = Me.IsActive(MyN)
            h.MxALL(MyN) = Me.MxALL(MyN)
            h.MxULT(MyN) = Me.MxULT(MyN)
            h.MyALL(MyN) = Me.MyALL(MyN)
            h.MyULT(MyN) = Me.MyULT(MyN)
            h.Fx(MyN) = Me.Fx(MyN)
            h.FxTension(MyN) = Me.FxTension(MyN)
            h.LoadVx(MyN) = Me.LoadVx(MyN)
            h.LoadVy(MyN) = Me.LoadVy(MyN)
            h.LoadMxx(MyN) = Me.LoadMxx(MyN)
            h.LoadMyy(MyN) = Me.LoadMyy(MyN)
            h.M(MyN) = Me.M(MyN)
            h.Flat(MyN) = Me.Flat(MyN)
            h.FS_ULT(MyN) = Me.FS_ULT(MyN)
            h.FS_GEO(MyN) = Me.FS_GEO(MyN)
            h.Pall(MyN) = Me.Pall(MyN)
            h.Pult(MyN) = Me.Pult(MyN)
            h.PallSTR(MyN) = Me.PallSTR(MyN)
            h.PallGEO(MyN) = Me.PallGEO(MyN)
            h.PallGEOtension(MyN) = Me.PallGEOtension(MyN)
            h.PultSTR(MyN) = Me.PultSTR(MyN)
            h.PultGEO(MyN) = Me.PultGEO(MyN)
            h.PultGEOtension(MyN) = Me.PultGEOtension(MyN)

            h.PallSTRtension(MyN) = Me.PallSTRtension(MyN)
            h.PultSTRtension(MyN) = Me.PultSTRtension(MyN)
            h.PallTension(MyN) = Me.PallTension(MyN)
            h.PultTension(MyN) = Me.PultTension(MyN)

            h.ResultsExist(MyN) = Me.ResultsExist(MyN)
            h.StressCheckGEO(MyN) = Me.StressCheckGEO(MyN)
            h.StressCheckGEOcomp(MyN) = Me.StressCheckGEOcomp(MyN)
            h.StressCheckGEOtension(MyN) = Me.StressCheckGEOtension(MyN)
            h.StressCheckSTR(MyN) = Me.StressCheckSTR(MyN)
            h.StressCheckSTRcomp(MyN) = Me.StressCheckSTRcomp(MyN)
            h.StressCheckSTRtension(MyN) = Me.StressCheckSTRtension(MyN)

            h.StressCheck(MyN) = Me.StressCheck(MyN)
            h.StressCheckGEO(MyN) = Me.StressCheckGEO(MyN)
            h.CapSTRcalc(MyN) = Me.CapSTRcalc(MyN)
            h.CapGEOcalc(MyN) = Me.CapGEOcalc(MyN)
            h.Tsteel(MyN) = Me.Tsteel(MyN)
            h.Tprotection(MyN) = Me.Tprotection(MyN)
            h.TlossSteel(MyN) = Me.TlossSteel(MyN)
            h.TlossProtect(MyN) = Me.TlossProtect(MyN)

            h.FXshaftGEO(MyN) = Me.FXshaftGEO(MyN)
            h.FXshaftTensionGEO(MyN) = Me.FXshaftTensionGEO(MyN)
            h.FXshaftGEO_ULT(MyN) = Me.FXshaftGEO_ULT(MyN)
            h.FXcylinderGEO(MyN) = Me.FXcylinderGEO(MyN)
            h.FXcylinderGEO_Tension(MyN) = Me.FXcylinderGEO_Tension(MyN)
            h.FXcylinderGEO_ULT(MyN) = Me.FXcylinderGEO_ULT(MyN)
            h.FXindividualPlate(MyN) = Me.FXindividualPlate(MyN)
            h.FXindividualPlate_ULT(MyN) = Me.FXindividualPlate_ULT(MyN)
            h.FXindividualPlateTension(MyN) = Me.FXindividualPlateTension(MyN)
            h.FXindividualPlateTension_ULT(MyN) = Me.FXindividualPlateTension_ULT(MyN)
            h.FXcylinderMethod(MyN) = Me.FXcylinderMethod(MyN)
            h.FXcylinderMethod_ULT(MyN) = Me.FXcylinderMethod_ULT(MyN)
            h.FXcylinderMethod_Tension(MyN) = Me.FXcylinderMethod_Tension(MyN)
            h.FXcylinderMethod_Tension_ULT(MyN) = Me.FXcylinderMethod_Tension_ULT(MyN)
            h.FXshaftCylinderGEO(MyN) = Me.FXshaftCylinderGEO(MyN)
            h.FXshaftCylinderGEO_ULT(MyN) = Me.FXshaftCylinderGEO_ULT(MyN)
            h.FXshaftCylinderGEOtension(MyN) = Me.FXshaftCylinderGEOtension(MyN)
            h.Lunbraced(MyN) = Me.Lunbraced(MyN)
            h.MyXML(MyN) = Me.MyXML(MyN)
            ' The tip plate copies its own stage data. Per-plate results in MyPlates are not
            ' copied here.
            Me.MyTipPlate.CopyStageResults(h.MyTipPlate, MyN)

            ' CopyStressPoint copies array contents, so later changes to this stage do not affect
            ' h.
            CopyStressPoint(Me.StressPoints(MyN), h.StressPoints(MyN))


            ' Only the per-criterion arrays are copied. The GEO scalar fields of PYcriteria are
            ' not transferred here.
            Array_Copy(Me.PYcriteria(MyN).Pall, h.PYcriteria(MyN).Pall)
            Array_Copy(Me.PYcriteria(MyN).Pult, h.PYcriteria(MyN).Pult)
            Array_Copy(Me.PYcriteria(MyN).HasPult, h.PYcriteria(MyN).HasPult, -1)
            Array_Copy(Me.PYcriteria(MyN).yAll, h.PYcriteria(MyN).yAll)
            Array_Copy(Me.PYcriteria(MyN).yUlt, h.PYcriteria(MyN).yUlt)

        End Sub

        ''' <summary>
        ''' Recomputes the whole-pile maxima from every stage's node results. When moments are
        ''' negligible, it rounds node results to remove numerical noise and computes the maxima
        ''' again.
        ''' </summary>
        Public Sub SetMaxMinValuesFromAllStages()

            Vxmax = 0
            Vymax = 0
            VxyMAX = 0
            Mxmax = 0
            Mymax = 0
            McombMax = 0
            Dxmax = 0
            Dymax = 0
            DxyMAX = 0
            DzMax = 0
            DzMin = 0

            ' STRmax keeps any larger value set earlier, for example by
            ' DetermineCriticalLoadsAndStages.
            STRmax = Math.Max(STRmax, Array_FindMax(StressCheck))
            Rmax = Array_FindMax(Me.Fx)
            Rmin = Array_FindMin(Me.FxTension)


            ' Each Get* call loops over all stages, so these maxima cover every stage, active or
            ' not.
            McombMax = GetMaxAbsMomentComb()
            Mxmax = GetMaxAbsMomentXX()
            Mymax = GetMaxAbsMomentYY()
            Vxmax = GetMaxAbsShearXX()
            Vymax = GetMaxAbsShearYY()
            VxyMAX = GetMaxAbsShearXY()
            DxyMAX = GetMaxAbsDxy()
            Dxmax = GetMaxDx()
            Dymax = GetMaxDy()
            DzMax = GetMaxDz()
            DzMin = GetMinDz()

            'check if results are too small to display properly
            If McombMax <= 0.000005 Then
                ' When McombMax is at most 0.000005, moments and shears are rounded to 3 decimals
                ' and displacements to RoundDX+2. A moment of 2E-7 therefore becomes 0, and the
                ' plots do not scale to noise.
                For nst1 As Integer = 0 To Me.StressPoints.Count - 1
                    If Me.StressPoints(nst1).PYpileRES Is Nothing Then Continue For
                    For j As Integer = 0 To Me.StressPoints(nst1).PYpileRES.GetUpperBound(0)
                        Me.StressPoints(nst1).PYpileRES(j).MBOT_XX = Math.Round(Me.StressPoints(nst1).PYpileRES(j).MBOT_XX, 3)
                        Me.StressPoints(nst1).PYpileRES(j).MBOT_YY = Math.Round(Me.StressPoints(nst1).PYpileRES(j).MBOT_YY, 3)
                        Me.StressPoints(nst1).PYpileRES(j).MTOP_XX = Math.Round(Me.StressPoints(nst1).PYpileRES(j).MTOP_XX, 3)
                        Me.StressPoints(nst1).PYpileRES(j).MTOP_YY = Math.Round(Me.StressPoints(nst1).PYpileRES(j).MTOP_YY, 3)

                        Me.StressPoints(nst1).PYpileRES(j).VBOT_XX = Math.Round(Me.StressPoints(nst1).PYpileRES(j).VBOT_XX, 3)
                        Me.StressPoints(nst1).PYpileRES(j).VBOT_YY = Math.Round(Me.StressPoints(nst1).PYpileRES(j).VBOT_YY, 3)
                        Me.StressPoints(nst1).PYpileRES(j).VTOP_XX = Math.Round(Me.StressPoints(nst1).PYpileRES(j).VTOP_XX, 3)
                        Me.StressPoints(nst1).PYpileRES(j).VTOP_YY = Math.Round(Me.StressPoints(nst1).PYpileRES(j).VTOP_YY, 3)

                        Me.StressPoints(nst1).PYpileRES(j).DX = Math.Round(Me.StressPoints(nst1).PYpileRES(j).DX, GeneralInfo.RoundDX + 2)
                        Me.StressPoints(nst1).PYpileRES(j).DY = Math.Round(Me.StressPoints(nst1).PYpileRES(j).DY, GeneralInfo.RoundDX + 2)
                    Next
                Next
                ' Maxima are recomputed from the rounded node values so they agree with what is
                ' displayed.
                McombMax = GetMaxAbsMomentComb()
                Mxmax = GetMaxAbsMomentXX()
                Mymax = GetMaxAbsMomentYY()
                Vxmax = GetMaxAbsShearXX()
                Vymax = GetMaxAbsShearYY()
                VxyMAX = GetMaxAbsShearXY()
                DxyMAX = GetMaxAbsDxy()
                Dxmax = GetMaxDx()
                Dymax = GetMaxDy()
                DzMax = GetMaxDz()
                DzMin = GetMinDz()
            End If
        End Sub

        ''' <summary>
        ''' Multiplies one stage's axial totals and every node's moments, shears and axial forces by
        ''' mf. Displacements and capacities are left as they are.
        ''' </summary>
        Public Sub AmplifyResults(ByRef MyN As Integer, ByRef mf As Double)

            Try
                Me.Fx(MyN) *= mf
                Me.M(MyN) *= mf
                Me.FxTension(MyN) *= mf

            Catch ex As Exception
            End Try
            ' A separate Try means a failure on the stage totals does not stop the node results
            ' from being scaled.
            Try
                If Me.StressPoints IsNot Nothing Then
                    AmplifyStressPointResults(Me.StressPoints(MyN), mf)
                End If
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Scales every node result of one stress point. A stress point without node results is
        ''' left alone.
        ''' </summary>
        Public Shared Sub AmplifyStressPointResults(ByRef r As StressPoint, ByRef m As Double)
            If r.PYpileRES IsNot Nothing Then
                For i As Integer = 0 To r.PYpileRES.GetUpperBound(0)
                    AmplifyPYStressResult(r.PYpileRES(i), m)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Scales force results in place. Calling it twice applies the factor twice, so each call
        ''' must happen once per result set.
        ''' </summary>
        Public Shared Sub AmplifyPYStressResult(ByRef r As PYpileResult, ByRef m As Double)
            r.MTOP_XX *= m
            r.MTOP_YY *= m
            r.MBOT_XX *= m
            r.MBOT_YY *= m
            r.VTOP_XX *= m
            r.VTOP_YY *= m
            r.VBOT_XX *= m
            r.VBOT_YY *= m
            r.Paxial *= m
            r.PaxialBot *= m
        End Sub

    End Class

    ''' <summary>
    ''' Copies one stress point into another, array by array, so the destination does not share the
    ''' source's result arrays. Several members are handled separately below.
    ''' </summary>
    Public Sub CopyStressPoint(ByRef source As StressPoint, ByRef destination As StressPoint)
        ' Array_Copy is called with the destination by reference, so the destination array is
        ' replaced with the copied values.
        Mod_Math.Array_Copy(source.Z, destination.Z)

        Mod_Math.Array_Copy(source.X, destination.X)

        Mod_Math.Array_Copy(source.Y, destination.Y)

        Mod_Math.Array_Copy(source.SVeff, destination.SVeff)

        Mod_Math.Array_Copy(source.SHeff, destination.SHeff)

        Mod_Math.Array_Copy(source.KhLat, destination.KhLat)

        Mod_Math.Array_Copy(source.SVtot, destination.SVtot)

        Mod_Math.Array_Copy(source.U, destination.U)

        Mod_Math.Array_Copy(source.fr, destination.fr)

        Mod_Math.Array_Copy(source.q, destination.q)

        Mod_Math.Array_Copy(source.c, destination.c)

        Mod_Math.Array_Copy(source.tf_shaft, destination.tf_shaft)

        Mod_Math.Array_Copy(source.tf_down, destination.tf_down)

        Mod_Math.Array_Copy(source.PdownDrag, destination.PdownDrag)

        Mod_Math.Array_Copy(source.dyGlobal, destination.dyGlobal)

        Mod_Math.Array_Copy(source.tf_shaftForTorque, destination.tf_shaftForTorque)

        Mod_Math.Array_Copy(source.D_Shaft, destination.D_Shaft)

        Mod_Math.Array_Copy(source.D_FINS, destination.D_FINS)

        Mod_Math.Array_Copy(source.tf_cylinder, destination.tf_cylinder)

        Mod_Math.Array_Copy(source.D_Cylinder, destination.D_Cylinder)

        Mod_Math.Array_Copy(source.xWidth, destination.xWidth)

        Mod_Math.Array_Copy(source.yWidth, destination.yWidth)

        Mod_Math.Array_Copy(source.OCR, destination.OCR)

        Mod_Math.Array_Copy(source.MySurfaceAng, destination.MySurfaceAng)

        Mod_Math.Array_Copy(source.KaLat, destination.KaLat)

        Mod_Math.Array_Copy(source.KpLat, destination.KpLat)

        Mod_Math.Array_Copy(source.N60, destination.N60)

        Mod_Math.Array_Copy(source.N60_NotDepthCorrected, destination.N60_NotDepthCorrected)

        Mod_Math.Array_Copy(source.Nspt, destination.Nspt)

        Mod_Math.Array_Copy(source.N10, destination.N10)

        Mod_Math.Array_Copy(source.Vpile, destination.Vpile)

        Mod_Math.Array_Copy(source.Omega, destination.Omega)

        Mod_Math.Array_Copy(source.NHsectionID, destination.NHsectionID)

        Mod_Math.Array_Copy(source.percentageL, destination.percentageL)

        Mod_Math.Array_Copy(source.Lid, destination.Lid)

        Mod_Math.Array_Copy(source.PER, destination.PER)

        Mod_Math.Array_Copy(source.X3D, destination.X3D)

        Mod_Math.Array_Copy(source.Y3D, destination.Y3D)

        Mod_Math.Array_Copy(source.Z3D, destination.Z3D)

        Mod_Math.Array_Copy(source.dz_soil, destination.dz_soil)

        Mod_Math.Array_Copy(source.uWaveX, destination.uWaveX)

        Mod_Math.Array_Copy(source.uWaveY, destination.uWaveY)

        Mod_Math.Array_Copy(source.uFlowX, destination.uFlowX)

        Mod_Math.Array_Copy(source.uFlowY, destination.uFlowY)

        ' Node results are rebuilt element by element through CopyPYpileResult, so they are
        ' independent of the source.
        destination.PYpileRES = CopyPYpileResult(source.PYpileRES)

        destination.PYpileRESDyn = CopyPYpileResult(source.PYpileRESDyn)

        CopyPYresponse(source.AxialSpring, destination.AxialSpring)

        CopyPYresponse(source.AxialSpringTension, destination.AxialSpringTension)

        CopyPYresponse(source.PYpileSTR, destination.PYpileSTR)

        destination.PYpileRES3D = CopyPYpileResult(source.PYpileRES3D)

        CopyPYresponse(source.FRADIAL, destination.FRADIAL)

        destination.Vxmax = source.Vxmax

        destination.Vymax = source.Vymax

        destination.Mxmax = source.Mxmax

        destination.Mymax = source.Mymax

        destination.Dxmax = source.Dxmax

        destination.Dymax = source.Dymax

        destination.DzMax = source.DzMax

        destination.DzMin = source.DzMin

        ' This assigns the array reference, so both stress points share the same HasExternalCasing
        ' array.
        destination.HasExternalCasing = source.HasExternalCasing

        ' Soil records are cloned one by one. When the source has no soil records, the destination
        ' keeps whatever it already held.
        If source.SL IsNot Nothing Then
            Dim UBb = source.SL.GetUpperBound(0)
            If UBb >= 0 Then
                ReDim destination.SL(UBb)
                For i As Integer = 0 To UBb
                    destination.SL(i) = source.SL(i).Clone(False, False)
                Next

            End If
        End If


    End Sub


    ''' <summary>
    ''' Returns a new array with each node result copied by the single-node overload. Nothing in
    ''' gives Nothing out.
    ''' </summary>
    Public Function CopyPYpileResult(ByRef o() As PYpileResult) As PYpileResult()
        If o Is Nothing Then Return Nothing

        Dim N As Integer = o.GetUpperBound(0)
        Dim pyc(N) As PYpileResult

        For i As Integer = 0 To N
            pyc(i) = CopyPYpileResult(o(i))
        Next

        Return pyc
    End Function
    ''' <summary>
    ''' Copies each node-result array in the list into a new list, keeping the order.
    ''' </summary>
    Public Function CopyPYpileResult(ByRef o As List(Of PYpileResult())) As List(Of PYpileResult())
        If o Is Nothing Then Return Nothing
        Dim pyc As New List(Of PYpileResult())
        For Each i As PYpileResult() In o
            Dim py As PYpileResult() = CopyPYpileResult(i)
            pyc.Add(py)
        Next
        Return pyc
    End Function

    ''' <summary>
    ''' Field-by-field copy of one node result into a new structure.
    ''' </summary>
    Public Function CopyPYpileResult(ByRef o As PYpileResult) As PYpileResult
        Dim py As New PYpileResult
        py.MTOP_XX = o.MTOP_XX
        py.MBOT_XX = o.MBOT_XX
        py.VTOP_XX = o.VTOP_XX
        py.VBOT_XX = o.VBOT_XX
        py.MTOP_YY = o.MTOP_YY
        py.MBOT_YY = o.MBOT_YY
        py.VTOP_YY = o.VTOP_YY
        py.VBOT_YY = o.VBOT_YY
        py.MTOP_XX_global = o.MTOP_XX_global
        py.MBOT_XX_global = o.MBOT_XX_global
        py.VTOP_XX_global = o.VTOP_XX_global
        py.VBOT_XX_global = o.VBOT_XX_global
        py.MTOP_YY_global = o.MTOP_YY_global
        py.MBOT_YY_global = o.MBOT_YY_global
        py.VTOP_YY_global = o.VTOP_YY_global
        py.VBOT_YY_global = o.VBOT_YY_global
        py.MTOP_COMB = o.MTOP_COMB
        py.MBOT_COMB = o.MBOT_COMB
        py.VTOP_COMB = o.VTOP_COMB
        py.VBOT_COMB = o.VBOT_COMB
        py.DX = o.DX
        py.DY = o.DY
        py.DZ = o.DZ
        py.DxMax = o.DxMax
        ' Clone gives a new Double array, so the copy does not share the source's eigen
        ' displacement arrays.
        If o.DxEigen IsNot Nothing Then py.DxEigen = o.DxEigen.Clone
        If o.DyEigen IsNot Nothing Then py.DyEigen = o.DyEigen.Clone
        If o.DzEigen IsNot Nothing Then py.DzEigen = o.DzEigen.Clone
        py.RX = o.RX
        py.RY = o.RY
        py.RZ = o.RZ
        py.HReaction_XX = o.HReaction_XX
        py.HReaction_YY = o.HReaction_YY
        py.HReaction_XX_global = o.HReaction_XX_global
        py.HReaction_YY_global = o.HReaction_YY_global
        py.HReaction_COMB = o.HReaction_COMB
        py.FReaction_XX = o.FReaction_XX
        py.FReaction_YY = o.FReaction_YY
        py.SECTION_TYPE = o.SECTION_TYPE
        py.Paxial = o.Paxial
        py.PaxialBot = o.PaxialBot
        py.McapXX = o.McapXX
        py.McapYY = o.McapYY
        py.VcapTOP = o.VcapTOP
        py.VcapBOT = o.VcapBOT
        py.VcapTOPYY = o.VcapTOPYY
        py.VcapBOTYY = o.VcapBOTYY
        py.VcapXX = o.VcapXX
        py.VcapYY = o.VcapYY
        py.Pcap = o.Pcap
        py.StressCheck = o.StressCheck
        py.StressCheckP = o.StressCheckP
        py.StressCheckM = o.StressCheckM
        py.StressCheckV = o.StressCheckV
        py.EI = o.EI
        py.THETA = o.THETA
        py.Fradial = o.Fradial
        py.FradialCAP = o.FradialCAP
        Return py
    End Function

    ''' <summary>
    ''' Copies the load and displacement arrays of one curve. The name is copied only when the
    ''' source has one, so a blank source name keeps the destination's name.
    ''' </summary>
    Public Sub CopyPYresponse(ByRef P1 As PYresponse, ByRef P2 As PYresponse)
        Mod_Math.Array_Copy(P1.P, P2.P)

        Mod_Math.Array_Copy(P1.y, P2.y)


        ' Name is the only non-array member transferred. The curve arrays above are copied through
        ' Array_Copy.
        If P1.Name <> "" Then P2.Name = P1.Name
    End Sub

    ''' <summary>
    ''' Rebuilds P2 with one copied curve per element of P1. A Nothing source gives a Nothing
    ''' destination.
    ''' </summary>
    Public Sub CopyPYresponse(ByRef P1() As PYresponse, ByRef P2() As PYresponse)
        If P1 Is Nothing Then
            P2 = Nothing
            Exit Sub
        End If

        Dim N As Integer = P1.GetUpperBound(0)
        If N < 0 Then
            P2 = Nothing
        End If
        ' Each element is reset before copying so no arrays from an earlier P2 remain.
        ReDim P2(N)
        For i As Integer = 0 To N

            P2(i) = Nothing

            CopyPYresponse(P1(i), P2(i))

        Next

    End Sub
    ''' <summary>
    ''' Copies a list of responses.
    ''' </summary>
    ''' <param name="P1"></param>
    ''' <param name="P2"></param>
    ''' <remarks></remarks>
    Public Sub CopyPYresponse(ByRef P1 As List(Of PYresponse), ByRef P2 As List(Of PYresponse))
        ' List version: a Nothing or empty source gives a Nothing destination, and otherwise a new
        ' list of copied curves.
        If P1 Is Nothing Then
            P2 = Nothing
            Exit Sub
        End If

        Dim N As Integer = P1.Count - 1
        If N < 0 Then
            P2 = Nothing
            Exit Sub
        End If
        ' A fresh list is created, so P2 no longer refers to any list it held before.
        P2 = New List(Of PYresponse)
        For i As Integer = 0 To N

            P2.Add(Nothing)

            CopyPYresponse(P1(i), P2(i))

        Next
    End Sub
    ''' <summary>
    ''' Copies a curve and scales its displacements by ymult. For example, y = [0, 2] with ymult = 3
    ''' gives [0, 6].
    ''' </summary>
    Public Sub CopyPYresponseAndMultY(ByRef P1 As PYresponse, ByRef P2 As PYresponse, ByRef ymult As Double)
        CopyPYresponse(P1, P2)
        If P2.y IsNot Nothing Then
            For i As Integer = 0 To P2.y.GetUpperBound(0)
                P2.y(i) *= ymult
            Next
        End If
        ' A curve whose loads are all zero is replaced by a two-point curve with P = 0 at y = 0
        ' and P = 0.001 at y = 1, so later lookups still see a rising curve.
        If P2.y IsNot Nothing Then
            Dim ARZERO As Boolean = True
            For i As Integer = 0 To P2.P.GetUpperBound(0)
                If P2.P(i) <> 0 Then
                    ARZERO = False
                    Exit For
                End If
            Next
            ' The replacement discards the scaled displacements, since every load on the original
            ' curve was zero.
            If ARZERO = True Then
                ReDim P2.P(1)
                ReDim P2.y(1)
                P2.P(0) = 0
                P2.y(0) = 0
                P2.P(1) = 0.001
                P2.y(1) = 1
            End If
        End If
    End Sub

End Module

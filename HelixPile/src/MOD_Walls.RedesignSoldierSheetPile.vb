' Finds the critical moment points of a wall, works out unbraced lengths, and resizes soldier-pile
' steel beams or sheet piles to carry the governing load. Redesign_Wall_DetCritical scans the
' node-by-stage result arrays for the worst non-negative and negative moments. The two redesign
' functions take such node and stage indices for a left and a right check, run the steel beam
' calculator on both, keep the one with the higher stress check and pass it to an optimizer.
' DET_ReqWall runs the support-based redesign on separate result and section objects, optionally
' overriding moments with statistical confidence values, and writes the sized section to MyWreq
' only when the redesign succeeds.
Imports System.Windows.Forms
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_SheetPileCorrosion
Imports DeepExCloud
Imports System.Drawing.Printing

Partial Module MOD_Walls

    ''' <summary>
    ''' Returns True only when supports exist and Redesign_Wall_WithSupports succeeds. MyW and Wsec
    ''' are not passed to that redesign, so the required section reaches the caller only through
    ''' MyWreq. With no supports, or on any failure, the result stays False. A warning is then shown
    ''' unless running silently, and it is logged when a scratch writer is given.
    ''' </summary>
    Public Function DET_ReqWall(ByRef MyW As MOD_WallResults.WallResults,
                                ByRef ST As List(Of Stage),
                                ByRef MyWreq As Wall,
                                ByRef SP As List(Of Support),
                                ByRef DEEP_REDtemp As MOD_Redesign.DEEP_Redesign,
                                ByRef MyI As MODprojectInfo.ProjectInformation,
                                ByVal SetConfidenceB As Boolean,
                                ByRef DS As MOD_DesignSection.DesignSection,
                                ByRef UserSoilCodeIndex1 As Integer,
                                ByRef Windex As Integer,
                                ByRef Wsec As Wall,
                                ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean

        Dim MyW2 As New MOD_WallResults.WallResults
        Dim MyW3 As New Wall
        Dim MyMsg As String
        Dim ProjectInfoTemp As New MODprojectInfo.ProjectInformation
        ' Defaults to failure so every early Exit Function below returns False.
        DET_ReqWall = False
        ProjectInfoTemp = MyI
        Try
            Try
                ' The moment overrides below are written into MyW2, not MyW, and the redesign then
                ' runs on MyW2 and MyW3.
                CopyWall(MyW, MyW2, ST.Count - 1, True, True, True, False, False, DS, False, -1, True, True, False, Windex, True, False, False)
                CopyWallSection(Wsec, MyW3, True, True, True)
                If SetConfidenceB Then
                    For jj As Integer = 0 To ST.Count - 1
                        ' A single stage whose spring analysis failed stops the whole request,
                        ' since that stage has no confidence moments to substitute.
                        If ST(jj).STAT_ConfidenceParameters.SpringHasFailed Then
                            MyMsg = "Statistical Confidence Level Moments can not be determined." & vbNewLine
                            MyMsg &= "Failure results are likely greater % than confidence level limits."
                            If RunInSilentMode = False Then MsgBox(MyMsg, MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Warning")
                            If MyScratch Is Nothing = False Then MyScratch.WriteMSG("        " & MyMsg)
                            Exit Function
                        End If
                        ' Each node's moment is replaced by the stage's confidence extreme with
                        ' its sign flipped: Mmax for non-negative moments and Mmin for negative
                        ' ones. For example, M = 12 with Mmax = 30 becomes -30.
                        For II As Integer = 0 To MyW2.RES.M.GetUpperBound(0)
                            If MyW2.RES.M(II, jj) >= 0 Then
                                MyW2.RES.M(II, jj) = -ST(jj).STAT_ConfidenceParameters.Mmax
                            Else
                                MyW2.RES.M(II, jj) = -ST(jj).STAT_ConfidenceParameters.Mmin
                            End If
                        Next
                    Next
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Error Copying to Req Wall Parameters")
                Exit Function
            End Try
            ' Redesign_Wall_WithSupports receives MyW2, including any overridden moments, and
            ' sizes MyW3. The outer Try discards any exception from it without a message, which
            ' leaves the result False.
            If SP.Count - 1 >= 0 Then
                DET_ReqWall = Redesign_Wall_WithSupports(Winst, ST, SP, DEEP_REDtemp, ProjectInfoTemp, 0, DS, UserSoilCodeIndex1, MyW2, MyW3, P3, -1)
            End If
        Catch ex As Exception
        End Try
        Try
            Try
                ' On success the sized section is copied out to MyWreq; a failure is only
                ' reported.
                If DET_ReqWall Then
                    CopyWallSection(MyW3, MyWreq, True, True, True)
                Else
                    MyMsg = "Minimum structural required wall properties" & vbNewLine
                    MyMsg &= "Can not be determined."
                    If RunInSilentMode = False Then MsgBox(MyMsg, MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Warning")
                    If MyScratch Is Nothing = False Then MyScratch.WriteMSG("        " & MyMsg)
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Error Copying to Req Wall Parameters")
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Error Determining Req Wall Parameters")
        End Try
        Return DET_ReqWall
    End Function
    ''' <summary>
    ''' Picks the governing node and stage for each bending sign, considering only nodes between the
    ''' stage's active wall top and bottom. Left outputs describe non-negative moments checked
    ''' against MultL, and right outputs describe negative moments checked against MultR. Each side
    ''' returns the moment magnitude and the axial load P at the same point. If no node qualifies,
    ''' the indices stay 0 and the moments stay 0.
    ''' </summary>
    Public Sub Redesign_Wall_DetCritical(ByRef MyW As MOD_WallResults.WallResults,
                                              ByRef ST As List(Of Stage),
                                              ByRef MmaxR As Double, ByRef MmaxL As Double,
                                              ByRef PmaxR As Double, ByRef PmaxL As Double,
                                              ByRef LuxL As Double, ByRef LuxR As Double,
                                              ByRef iCritL As Integer, ByRef iCritR As Integer,
                                              ByRef nCritL As Integer, ByRef nCritR As Integer)
        Dim nSt As Integer
        Dim Mratio As Double, M_Maxpos As Double, M_Maxneg As Double, P_maxpos As Double, P_maxneg As Double
        Dim jjMaxpos As Integer, jjMaxneg As Integer, iiMaxpos As Integer, iiMaxneg As Integer
        Dim Mc_pos As Double = 0
        Dim Mc_Neg As Double = 0
        nSt = ST.Count - 1
        Mratio = 0
        ' The first pass ranks nodes by demand over capacity, |M/Mult|, so a smaller moment at a
        ' weaker point can govern. For example, M = 50 with MultL = 100 (ratio 0.5) beats M = 80
        ' with MultL = 200 (ratio 0.4).
        For jj As Integer = 0 To nSt
            For II As Integer = 0 To MyW.Nd
                If MyW.RES.EL(II) <= ST(jj).WallTopActive Then
                    If MyW.RES.EL(II) >= ST(jj).WallBottomActive Then
                        If (MyW.RES.MultL(II, jj) <> 0) And MyW.RES.M(II, jj) >= 0 Then
                            Mratio = Math.Abs(MyW.RES.M(II, jj) / MyW.RES.MultL(II, jj))
                            If Mratio > Mc_pos Then
                                Mc_pos = Mratio : iiMaxpos = II : jjMaxpos = jj : P_maxpos = MyW.RES.P(II, jj) : M_Maxpos = MyW.RES.M(II, jj)
                            End If
                        End If
                        If (MyW.RES.MultR(II, jj) <> 0) And MyW.RES.M(II, jj) < 0 Then
                            Mratio = Math.Abs(MyW.RES.M(II, jj) / MyW.RES.MultR(II, jj))
                            If Mratio > Mc_Neg Then
                                Mc_Neg = Mratio : iiMaxneg = II : jjMaxneg = jj : P_maxneg = MyW.RES.P(II, jj) : M_Maxneg = MyW.RES.M(II, jj)
                            End If
                        End If
                    End If
                End If
            Next
        Next jj
        ' The second pass covers nodes with a zero capacity value, where no ratio can be formed.
        ' Such a node replaces the choice only when its raw moment exceeds the moment picked so
        ' far; for example, a node with MultL = 0 and M = 60 beats the 50 kept above.
        For jj As Integer = 0 To nSt
            For II As Integer = 0 To MyW.Nd
                If MyW.RES.EL(II) <= ST(jj).WallTopActive Then
                    If MyW.RES.EL(II) >= ST(jj).WallBottomActive Then
                        If MyW.RES.MultL(II, jj) = 0 Then
                            If MyW.RES.M(II, jj) > M_Maxpos Then
                                iiMaxpos = II : jjMaxpos = jj : P_maxpos = MyW.RES.P(II, jj) : M_Maxpos = MyW.RES.M(II, jj)
                            End If
                        End If
                        If MyW.RES.MultR(II, jj) = 0 Then
                            If MyW.RES.M(II, jj) < M_Maxneg Then
                                iiMaxneg = II : jjMaxneg = jj : P_maxneg = MyW.RES.P(II, jj) : M_Maxneg = MyW.RES.M(II, jj)
                            End If
                        End If
                    End If
                End If
            Next
        Next jj
        ' Abs turns the negative right-side moment into a magnitude; its sign is implied by the
        ' side it is returned on.
        iCritL = iiMaxpos : nCritL = jjMaxpos : PmaxL = P_maxpos : MmaxL = Math.Abs(M_Maxpos)
        iCritR = iiMaxneg : nCritR = jjMaxneg : PmaxR = P_maxneg : MmaxR = Math.Abs(M_Maxneg)
    End Sub
    ''' <summary>
    ''' Unbraced length at elevation ELcheck for stage MyN. Below the excavation level it is
    ''' LUbelow, and above the highest counted support it is the cantilever length from the wall
    ''' top. Between levels it is the spacing of the bracketing supports, or of the lowest support
    ''' and the excavation. A support counts when it is active in the stage, attached to this wall
    ''' at either end, and above the excavation.
    ''' </summary>
    Function Lu_Wall_At_I_wSupports(ByRef MyN As Integer,
                                ByRef MyW As MOD_WallResults.WallResults,
                                ByRef SP As List(Of Support),
                                ByRef ST As List(Of Stage),
                                  ByRef ELcheck As Double, ByRef LUbelow As Double,
                                    ByRef Windex As Integer, ByRef AddLuBelowLowestSupport As Boolean)

        ' The excavation elevation is the node elevation at the stage's excavation node index.
        Dim ELexc As Double = MyW.RES.EL(MyW.RES.iExc(MyN))
        Dim LU_x As Double
        Dim I As Integer, J As Integer, nX As Integer, XX As Double
        Dim ELsc() As Double
        If ELcheck < ELexc Then
            LU_x = LUbelow
        Else
            nX = -1
            For I = 0 To SP.Count - 1
                If (SP(I).IsActive(MyN) = True) AndAlso ((SP(I).WallIndex = Windex) Or (SP(I).WallIndexEnd = Windex)) Then
                    If SP(I).Z > ELexc Then
                        nX += 1 : ReDim Preserve ELsc(nX) : ELsc(nX) = SP(I).Z
                    End If
                End If
            Next
            ' The excavation level is appended as the lowest bracket point. If it is the only
            ' entry, no support lies above it and the full length from the wall top is used.
            nX += 1 : ReDim Preserve ELsc(nX) : ELsc(nX) = ELexc
            If nX = 0 Then
                LU_x = MyW.RES.Top - ELcheck
            Else
                If nX >= 0 Then
                    ' Descending sort so ELsc(0) is the highest support and each pair of
                    ' consecutive entries bounds one span.
                    For I = 0 To nX - 1
                        For J = I + 1 To nX
                            If ELsc(J) > ELsc(I) Then XX = ELsc(I) : ELsc(I) = ELsc(J) : ELsc(J) = XX
                        Next
                    Next
                End If
                If ELcheck >= ELsc(0) Then
                    LU_x = MyW.RES.Top - ELcheck
                ElseIf ELcheck < ELsc(nX) Then
                    LU_x = LUbelow
                Else
                    ' For example, with top 12, supports at 10 and 5 and excavation 0: ELcheck 7
                    ' lies in 10..5 and gives 5, and ELcheck 11 gives 12 - 11 = 1. ELcheck 3 lies
                    ' in 5..0 and gives 5, plus LUbelow when AddLuBelowLowestSupport is set.
                    For I = 0 To nX - 1
                        If (ELcheck <= ELsc(I)) And (ELcheck >= ELsc(I + 1)) Then
                            LU_x = ELsc(I) - ELsc(I + 1)
                            ' The last entry is the excavation level, so LUbelow is added only for
                            ' the span that ends at the excavation.
                            If I + 1 = ELsc.GetUpperBound(0) Then
                                If AddLuBelowLowestSupport = True Then LU_x += LUbelow
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        Return LU_x
    End Function
    ''' <summary>
    ''' Cantilever version. Above the excavation the length runs from the wall top down to ELcheck,
    ''' optionally extended by LuBelow; below the excavation LuBelow alone is used. For example, top
    ''' 10, ELcheck 4 and LuBelow 3 give 6, or 9 with the option set.
    ''' </summary>
    Function Lu_Wall_At_I_noSupports(ByRef MyN As Integer,
                                ByRef MyW As MOD_WallResults.WallResults,
                                ByRef ST As List(Of Stage),
                                  ByRef ELcheck As Double, ByRef LuBelow As Double, ByRef OptionAddLuBelowAboveExcavation As Boolean) As Double
        Dim ELexc As Double = MyW.RES.EL(MyW.RES.iExc(MyN))
        Dim LU_x As Double
        If ELcheck < ELexc Then
            LU_x = LuBelow
        Else
            LU_x = MyW.RES.Top - ELcheck
            If OptionAddLuBelowAboveExcavation Then LU_x += LuBelow
        End If
        Return LU_x
    End Function
    ''' <summary>
    ''' Checks the current beam twice, at the left critical point with length LuXL and at the right
    ''' with LuXR, then optimizes against whichever check has the higher stress ratio. MyW.Beam is
    ''' replaced only when the optimizer reports success.
    ''' </summary>
    Public Function Redesign_SoldierPileWall(ByRef MyW As MOD_Walls.Wall,
                                      ByVal nCritL As Integer, ByVal iCritL As Integer,
                                      ByVal nCritR As Integer, ByVal iCritR As Integer,
                                      ByVal LuXL As Double, ByVal LuXR As Double,
                                      ByVal MyS_Code As Integer, ByVal MyR As MOD_Redesign.DEEP_Redesign,
                                      ByRef MyU As Integer,
                                      ByRef MyI As MODprojectInfo.ProjectInformation,
                                      ByRef MySizeStandard As Integer, ByRef MyWres As MOD_WallResults.WallResults,
                                      ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                      ByRef ModOpt As MOD_ModelOptimizer.ModelOptimizer,
                                      ByRef DS As MOD_DesignSection.DesignSection, ByRef UserSoilCodeIndex1 As Integer) As Boolean


        Dim SC As New MOD_SteelBeamCalculator.SteelBeamCalculator
        Dim MyBeam As New MOD_SteelBeams.SteelBeam
        Dim p_b As New Beam_Check
        Dim pX_b As Beam_Check
        Dim pL As New MOD_Loads.BeamLoad
        Dim pXl As MOD_Loads.BeamLoad
        Dim MyMsg1 As String, MyMsg2 As String, MyMsg3 As String
        Dim MyXmlResults As New MOD_XmlResults.MyXML_Result
        MyBeam = MyW.Beam
        ' Effective length factors, moment gradient factors and Cb are all 1. The strong-axis
        ' length is the unbraced length, and the lateral-torsional length is the larger of the
        ' wall's Lb and that length.
        p_b.Kx = 1
        p_b.Ky = 1
        p_b.CmX = 1
        p_b.CmY = 1
        p_b.Cb = 1
        p_b.AnA = 90
        p_b.AnB = 0
        p_b.Lx = LuXL
        p_b.Ly = MyW.Lb
        p_b.Lb = Math.Max(MyW.Lb, LuXL)
        p_b.IncludeWeight = False
        ' The seismic flag and the overstress allowance are set per critical stage; the allowance
        ' comes from the first entry of the soil code the design section returns for that stage.
        p_b.IsEQK = DS.IsSeismic(nCritL)
        Dim TempSG As New MOD_SoilCodes.General_SoilCode
        DS.Return_TempUserCode(nCritL, UserSoilCodeIndex1, TempSG)
        DS.SetBeamCheckOverstress(TempSG.S(0), p_b)
        ' Only the moment magnitude is checked, so the same beam serves both faces; the axial load
        ' keeps its sign.
        pL.Mx = Math.Abs(MyWres.RES.M(iCritL, nCritL))
        pL.P = MyWres.RES.P(iCritL, nCritL)
        SC.Analyze_SteelBeamComb(MyBeam, pL, p_b, MyMsg1, SteelCodes(MyS_Code), MyU, MyW.SteelMatIndex, MyW.UseDoubleChannel, MyXmlResults, MyI)
        pX_b.Kx = 1
        pX_b.Ky = 1
        pX_b.CmX = 1
        pX_b.CmY = 1
        pX_b.Cb = 1
        pX_b.AnA = 90
        pX_b.AnB = 0
        pX_b.Lx = LuXR
        pX_b.Ly = MyW.Lb
        pX_b.Lb = Math.Max(MyW.Lb, LuXR)
        pX_b.IncludeWeight = False
        pX_b.IsEQK = DS.IsSeismic(nCritR)
        TempSG = New MOD_SoilCodes.General_SoilCode
        DS.Return_TempUserCode(nCritR, UserSoilCodeIndex1, TempSG)
        DS.SetBeamCheckOverstress(TempSG.S(0), pX_b)
        pXl.Mx = Math.Abs(MyWres.RES.M(iCritR, nCritR))
        pXl.P = MyWres.RES.P(iCritR, nCritR)
        SC.Analyze_SteelBeamComb(MyBeam, pXl, pX_b, MyMsg2, SteelCodes(MyS_Code), MyU, MyW.SteelMatIndex, MyW.UseDoubleChannel, MyXmlResults, MyI)
        Dim pCrit_b As Beam_Check
        Dim pL_crit As MOD_Loads.BeamLoad
        ' Ties go to the right side.
        If pX_b.StressCheck >= p_b.StressCheck Then
            pCrit_b = pX_b
            pL_crit = pXl
        Else
            pCrit_b = p_b
            pL_crit = pL
        End If
        ' When the optimizer holds an explicit list of soldier-pile beams, sizing is limited to
        ' that list; otherwise the overload taking a message string is used. Both overloads
        ' receive the preferred sizes, the keep-within-limits flag and the depth bounds from the
        ' redesign settings.
        Dim prefsteels As List(Of Double) = ModOpt.ReturnPrefferedWallSizeArray(MyW.WallType, True, MyI)
        If ModOpt.SteelBeamsForSoldierPileWalls.Count = 0 Then
            Redesign_SoldierPileWall = Optimize_Steel_Beam(MyBeam,
                                                       pL_crit, pCrit_b, MyMsg3,
                                                       SteelCodes(MyS_Code),
                                                       (MyR.WL_SP_KeepWithinLimits), (MyR.WL_SP_KeepWithinLimits),
                                                       MyR.WL_SP_Dplus, MyR.WL_SP_Dminus,
                                                       MyU, MyI, MySizeStandard, MyW.SteelMatIndex, MyW.UseDoubleChannel,
                                                       0, "Optimize steel pile wall: " & MyW.Name, P3.Steel, prefsteels, -1, False)
        Else
            Redesign_SoldierPileWall = Optimize_Steel_Beam(MyBeam,
                                                       pL_crit, pCrit_b, ModOpt.SteelBeamsForSoldierPileWalls,
                                                       SteelCodes(MyS_Code),
                                                       (MyR.WL_SP_KeepWithinLimits), (MyR.WL_SP_KeepWithinLimits),
                                                       MyR.WL_SP_Dplus, MyR.WL_SP_Dminus,
                                                       MyU, MyI, MySizeStandard, MyW.SteelMatIndex, MyW.UseDoubleChannel,
                                                       0, "Optimize steel pile wall: " & MyW.Name, P3.Steel, prefsteels, -1)
        End If

        If Redesign_SoldierPileWall = True Then
            MyW.Beam = MyBeam
        End If
        Return Redesign_SoldierPileWall
    End Function
    ''' <summary>
    ''' Same left/right check as the soldier-pile version, but on a beam section built from the
    ''' sheet pile. It uses only the in-plane length and an optional corrosion reduction at each
    ''' critical elevation. The resisting moment Mr of the governing side goes to
    ''' Optimize_Sheet_Pile, which receives either the shared SheetPileList or OverrideFileNumber.
    ''' </summary>
    Public Function Redesign_Wall_SheetPile(ByRef MyW As MOD_Walls.Wall,
                                      ByVal nCritL As Integer, ByVal iCritL As Integer,
                                      ByVal nCritR As Integer, ByVal iCritR As Integer,
                                      ByVal LuXL As Double, ByVal LuXR As Double,
                                      ByVal MyS_Code As Integer, ByVal MyR As MOD_Redesign.DEEP_Redesign,
                                      ByRef MyU As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef MyWres As MOD_WallResults.WallResults, ByVal UserSoilCodeIndex1 As Integer, Optional OverrideFileNumber As Integer = -1)
        Dim SC As New MOD_SteelBeamCalculator.SteelBeamCalculator
        Dim MyBeam As New MOD_SteelBeams.SteelBeam
        Dim MySheet As New SheetPile
        Dim p_b As New Beam_Check
        Dim pX_b As Beam_Check
        Dim pL As New MOD_Loads.BeamLoad
        Dim pXl As MOD_Loads.BeamLoad
        Dim MyMsg1 As String = "", MyMsg2 As String = "", MyMsg3 As String = ""
        Dim Redesign_SheetPile As Boolean
        Dim MyXmlResults As New MOD_XmlResults.MyXML_Result

        MySheet = MyW.Sheet
        ' The sheet section is converted into beam properties from the wall's steel modulus, yield
        ' strength, units and S before any check.
        Transfer_Sheet_To_Beam(MySheet, MyBeam, MyW.Esteel, MyW.FySteel, MyU, MyW.S)
        p_b.Kx = 1
        p_b.Ky = 1
        p_b.CmX = 1
        p_b.CmY = 1
        p_b.Cb = 1
        p_b.AnA = 90
        p_b.AnB = 0
        p_b.Lx = LuXL
        ' Ly and Lb are zero, so only the in-plane length LuXL enters the check.
        p_b.Ly = 0
        p_b.Lb = 0
        p_b.IncludeWeight = False
        Dim TempSG As New MOD_SoilCodes.General_SoilCode
        DS.Return_TempUserCode(nCritL, UserSoilCodeIndex1, TempSG)
        DS.SetBeamCheckOverstress(TempSG.S(0), p_b)
        pL.Mx = Math.Abs(MyWres.RES.M(iCritL, nCritL))
        pL.P = MyWres.RES.P(iCritL, nCritL)
        Dim tSh As Double = MyW.Sheet.Tf
        Dim Mr_L As Double = 0
        ' Corrosion is switched on per stage in the first staging entry. When it is on, the beam
        ' properties are adjusted at the critical node's elevation and the resisting moment is
        ' returned in Mr_L, which otherwise stays 0.
        If DS.Staging(0).S(nCritL).SheetPileCorrosionSettings.ExamineCorrosion Then
            tSh = DS.Staging(0).S(nCritL).SheetPileCorrosionSettings.AdjustSheetBeamProperties(
                                MyBeam, MyWres.RES.EL(iCritL), DS.Staging(Windex).S(nCritL), nCritL, MyW.Sheet, Mr_L, DS.Staging(0).MyWall.X, MyXmlResults, DS.ProjectInfo)
        End If
        SC.Analyze_SteelBeamComb(MyBeam, pL, p_b, MyMsg1, SteelCodes(MyS_Code), MyU, MyW.SteelMatIndex, False, MyXmlResults, DS.ProjectInfo, Nothing)
        pX_b.Kx = 1
        pX_b.Ky = 1
        pX_b.CmX = 1
        pX_b.CmY = 1
        pX_b.Cb = 1
        pX_b.AnA = 90
        pX_b.AnB = 0
        pX_b.Lx = LuXR
        pX_b.Ly = 0
        pX_b.Lb = 0
        pX_b.IncludeWeight = False
        Dim TempSG1 As New MOD_SoilCodes.General_SoilCode
        DS.Return_TempUserCode(nCritR, UserSoilCodeIndex1, TempSG1)
        DS.SetBeamCheckOverstress(TempSG1.S(0), pX_b)
        pXl.Mx = Math.Abs(MyWres.RES.M(iCritR, nCritR))
        pXl.P = MyWres.RES.P(iCritR, nCritR)
        Dim tSh_R As Double = MyW.Sheet.Tf
        Dim Mr_R As Double = 0
        ' The beam is rebuilt from the sheet before the right-side check, so properties adjusted
        ' for the left critical elevation are not reused.
        Transfer_Sheet_To_Beam(MySheet, MyBeam, MyW.Esteel, MyW.FySteel, MyU, MyW.S)
        If DS.Staging(0).S(nCritR).SheetPileCorrosionSettings.ExamineCorrosion Then
            tSh_R = DS.Staging(0).S(nCritR).SheetPileCorrosionSettings.AdjustSheetBeamProperties(
                                MyBeam, MyWres.RES.EL(iCritR), DS.Staging(Windex).S(nCritR), nCritR, MyW.Sheet, Mr_R, DS.Staging(0).MyWall.X, MyXmlResults, DS.ProjectInfo)
        End If
        SC.Analyze_SteelBeamComb(MyBeam, pXl, pX_b, MyMsg2, SteelCodes(MyS_Code), MyU, MyW.SteelMatIndex, False, MyXmlResults, DS.ProjectInfo, Nothing)
        Dim pCrit_b As Beam_Check
        Dim pL_crit As MOD_Loads.BeamLoad, Mr_crit As Double
        ' Ties go to the right side, and Mr_crit follows the chosen side.
        If pX_b.StressCheck >= p_b.StressCheck Then
            pCrit_b = pX_b
            pL_crit = pXl
            Mr_crit = Mr_R
        Else
            pCrit_b = p_b
            pL_crit = pL
            Mr_crit = Mr_L
        End If
        If MOD_ModelOptimizer.ModelOptimizer.SheetPileList.Count = 0 Then
            Redesign_SheetPile = MOD_Walls.Optimize_Sheet_Pile(MyW, MyW.Sheet, pL_crit, pCrit_b, MyMsg3, SteelCodes(MyS_Code), (MyR.WL_SH_KeepSameMan), MyU, Mr_crit, DS.ProjectInfo, OverrideFileNumber)
        Else
            Redesign_SheetPile = MOD_Walls.Optimize_Sheet_Pile(MyW, MyW.Sheet, pL_crit, pCrit_b, MyMsg3, SteelCodes(MyS_Code), (MyR.WL_SH_KeepSameMan), MyU, Mr_crit, DS.ProjectInfo, MOD_ModelOptimizer.ModelOptimizer.SheetPileList)
        End If

        ' MyBeam holds the section last built and adjusted for the right-side check;
        ' Optimize_Sheet_Pile receives MyW and MyW.Sheet rather than MyBeam.
        If Redesign_SheetPile = True Then
            MyW.Beam = MyBeam
        End If
        Return Redesign_SheetPile
    End Function
End Module

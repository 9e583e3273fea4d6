' Stores staged analysis results on a wall element, builds a stiffness-adjustment command when its
' section changes between stages, places the element relative to a reference wall, and works out
' its moment and shear capacities. PassParatieResults fills the per-stage end arrays (MI, MJ, VI,
' VJ, HoopI, HoopJ) and fills EL on stage 0. CalculateCapacity runs CapacityDeepCalcs first and
' then lagging design for each stage. CapacityDeepCalcs sizes a WallResults object through
' CopyToWall, feeds it one stage at a time through CopyToWallResults and the capacity updates, and
' copies the capacities back with CopyWallCapToElement. Mcap_DIVIDE and Vcap_DIVIDE later scale
' the stored capacities for one stage.
Imports HelixPile.MOD_Walls
Partial Module MOD_WallElements
    Partial Public Class WallElement
        'INPUT
        'RESULTS
        ''' <summary>
        ''' Maps one stage's node results onto element I/J ends. Each value is sign-flipped and
        ''' scaled by the S of the section used in that stage. EL is filled only in stage 0, so
        ''' stage 0 must be passed before any other stage.
        ''' </summary>
        Public Sub PassParatieResults(ByRef iST As Integer, ByRef MyEL() As Double, ByRef M1() As Double, ByRef V1() As Double, ByRef HOOP1() As Double, ByRef WallSections() As Wall)
            ' Moments and shears are scaled by the S of the section assigned to this stage, and
            ' hoop values are not scaled. For example, if WallProperty(iST) = 2, every M and V
            ' value is multiplied by WallSections(2).S.
            Dim Scoeff As Double = WallSections(WallProperty(iST)).S
            Dim cntA As Integer
            Dim cntB As Integer
            'FIRST PILE
            If iST = 0 Then EL(0) = MyEL(0)
            MI(0, iST) = 0
            MJ(0, iST) = -M1(0) * Scoeff
            VI(0, iST) = -V1(0) * Scoeff
            VJ(0, iST) = -V1(0) * Scoeff
            HoopI(0, iST) = 0
            HoopJ(0, iST) = HOOP1(0)

            cntB = 1
            For cntA = 1 To MyEL.GetUpperBound(0) - 2 Step 2
                If iST = 0 Then EL(cntB) = MyEL(cntA)
                MI(cntB, iST) = -M1(cntA) * Scoeff
                MJ(cntB, iST) = -M1(cntA + 1) * Scoeff
                VI(cntB, iST) = -V1(cntA) * Scoeff
                VJ(cntB, iST) = -V1(cntA + 1) * Scoeff
                HoopI(cntB, iST) = HOOP1(cntA)
                HoopJ(cntB, iST) = HOOP1(cntA + 1)
                cntB = cntB + 1
            Next cntA
            'LAST PILE
            cntA = MyEL.GetUpperBound(0)
            ' The last element index comes from EL's own bound, not from cntB, so EL must already
            ' be sized to follow the paired entries (upper bound 3 in the example above).
            cntB = EL.GetUpperBound(0)
            If iST = 0 Then EL(cntB) = MyEL(cntA)
            MI(cntB, iST) = -M1(cntA) * Scoeff
            ' The last element repeats its I-end moment at its J end, takes both shears from the
            ' last node, and has zero hoop at J.
            MJ(cntB, iST) = MI(cntB, iST)
            VI(cntB, iST) = -V1(cntA) * Scoeff
            VJ(cntB, iST) = -V1(cntA) * Scoeff
            HoopI(cntB, iST) = HOOP1(cntA)
            HoopJ(cntB, iST) = 0
        End Sub
        ''' <summary>
        ''' Returns the "variable" command only when a section change is found; otherwise the
        ''' function result is never assigned, so the caller gets Nothing. The same applies to
        ''' tempScalcWall, which receives tempS2.
        ''' </summary>
        Public Function GenerateVariableThicknessCommand(ByRef ename As String, ByRef MyN As Integer, ByRef FirstAct As Integer, ByRef Estandard As Double, ByRef THstandard As Double,
                                                        ByVal WSEC() As Wall,
                                                         ByRef MyI As MODprojectInfo.ProjectInformation,
                                                         ByRef tempScalcWall As String,
                                                         ByRef tempSpace1 As String, ByRef MC() As MOD_Materials.StructuralMaterial, ByRef MST() As MOD_Materials.StructuralMaterial, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As String
            '
            '   Options: "tapered" or "variable" (uknown) to be resolved within HC
            '
            Dim VARTEMP As String
            Dim tempS2 As String
            ' A negative FirstAct produces no command and no calculation text.
            If FirstAct >= 0 Then
                Dim SectionChange As Boolean = False
                Dim wprop As Integer
                VARTEMP = ""
                Dim IxRat As Double = 1
                ' A change is recognised only after FirstAct and only in an active stage, when the
                ' previous stage is inactive or uses a different WallProperty. With all stages
                ' active and WallProperty = (1,1,2), MyN = 2 is a change and MyN = 1 is not.
                If MyN > FirstAct AndAlso IsActive(MyN) Then
                    If IsActive(MyN - 1) Then
                        If WallProperty(MyN) <> WallProperty(MyN - 1) Then
                            SectionChange = True
                            wprop = WallProperty(MyN)
                        End If
                    Else
                        SectionChange = True
                        wprop = WallProperty(MyN)
                    End If
                End If
                If SectionChange Then
                    tempS2 = tempSpace1 & "* Wall element " & ename & " stiffness adjusted in stage " & MyN & vbCrLf
                    Dim E1 As Double
                    Dim TH2 As Double
                    Dim str1 As String
                    ' E1 comes from the material of the section for stage MyN, which is the same
                    ' section as wprop here.
                    WINPARA_SetDefaultWallMaterial(WSEC(WallProperty(MyN)), WallIndex, str1, E1, MC, MST, DS.ShapeType, P3.Timber, P3.RebarSteel)
                    TH2 = PAR_GEN_WALL_TH(WSEC(wprop), E1, MyI.UnitSystem, MyI, tempS2, tempSpace1, False, DS.ShapeType, DS.Staging(WallIndex).MyWall, P3, DS.IgnoreWallHoopAction)
                    ' Factor = E ratio times the thickness ratio cubed, rounded to 5 decimals. For
                    ' example, with equal E and TH2 = 1.2 × THstandard, 1.2^3 gives 1.728.
                    IxRat = Math.Round(E1 / Estandard * (TH2 / THstandard) ^ 3, 5)
                    tempS2 = tempS2 & tempSpace1 & "* Inertia adjusted by Factor = (EstandardNew / Estandard) x (THnew / THstandard) ^ 3" & vbCrLf
                    tempS2 = tempS2 & tempSpace1 & "*                     Factor = (" & Math.Round(E1, 3) & "/" & Math.Round(Estandard, 3) & ") x (" & Math.Round(TH2, 5) & "/" & Math.Round(THstandard, 5) & ")^ 3 = " & IxRat & vbCrLf
                    ' Command text is "variable", the element name and the factor, ended by CRLF.
                    VARTEMP = "variable " & ename & " " & IxRat & vbCrLf
                End If
            End If
            ' tempScalcWall is overwritten, not appended to.
            tempScalcWall = tempS2
            If VARTEMP <> "" Then GenerateVariableThicknessCommand = VARTEMP
        End Function
        ''' <summary>
        ''' PositionOption 3 leaves X as it is. Every other option rebuilds X from the reference
        ''' wall's attach point.
        ''' </summary>
        Public Sub ExaminePosition(ByRef MyWREF As Wall, ByRef WSEC() As Wall, ByRef WrefInst As MOD_WallResults.WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation)
            If PositionOption <> 3 Then
                Dim ATTACH_X As Double = WrefInst.X
                ' For an inclined reference wall, the attach point is moved by the top difference
                ' times tan(beta in degrees). A 2 m difference at 10° shifts it by about 0.353.
                If WrefInst.WallIsInclined Then ATTACH_X = ATTACH_X + (WrefInst.Top - Me.Top) * Math.Tan(WrefInst.BetaWall * Math.PI / 180)
                Dim Walltip As Double
                ' The reference wall tip is its X plus W, plus PileOffset only for types 0, 2 and
                ' 3 when UsePileOffset is set. Types not listed leave Walltip at 0.
                Select Case MyWREF.WallType
                    Case 0, 2, 3
                        If Not MyWREF.UsePileOffset Then
                            Walltip = ATTACH_X + MyWREF.W
                        Else
                            Walltip = ATTACH_X + MyWREF.W + MyWREF.PileOffset
                        End If
                    Case 1
                        Walltip = ATTACH_X + MyWREF.W
                    Case 4
                        Walltip = ATTACH_X + MyWREF.W
                    Case 5, 6, 8, 9
                        Walltip = ATTACH_X + MyWREF.W
                End Select
                Dim W_AttachMyWall As Double
                ' The element's own width is read from the section it uses in stage 0. Types not
                ' listed leave W_AttachMyWall at 0.
                Select Case WSEC(WallProperty(0)).WallType
                    Case 0, 2, 3
                        If Not MyWREF.UsePileOffset Then
                            W_AttachMyWall = WSEC(WallProperty(0)).W
                        Else
                            W_AttachMyWall = WSEC(WallProperty(0)).W + WSEC(WallProperty(0)).PileOffset
                        End If
                    Case 1, 4, 5, 6
                        W_AttachMyWall = WSEC(WallProperty(0)).W
                End Select
                ' -1 puts the element behind the attach point by its own width, 0 puts it at the
                ' attach point, 1 at the reference tip, and 2 at the attach point plus Xoff.
                Select Case PositionOption
                    Case -1
                        X = ATTACH_X - W_AttachMyWall
                        ' When TrimWall is true, the position moves by half of (W - beam depth ×
                        ' ConvDX). With W = 1.0 and a converted depth of 0.6, the shift is 0.2.
                        If MOD_Walls.TrimWall(MyWREF, MyI) Then X = X + 0.5 * (MyWREF.W - MyWREF.Beam.D * MyI.ConvDX)
                    Case 0
                        X = ATTACH_X
                    Case 1
                        X = Walltip
                        If MOD_Walls.TrimWall(MyWREF, MyI) Then X = X - 0.5 * (MyWREF.W - MyWREF.Beam.D * MyI.ConvDX)
                    Case 3
                        'do nothing
                    Case 2
                        X = ATTACH_X + Xoff
                End Select
            End If
        End Sub
        ''' <summary>
        ''' Copies the placement and fixity settings, and gives W2 new IsActive and WallProperty
        ''' arrays. Result arrays such as EL, MI and MultL are not copied.
        ''' </summary>
        Public Sub Copy(ByVal W1 As WallElement, ByRef W2 As WallElement)
            W2.Name = W1.Name
            W2.WallIndex = W1.WallIndex
            W2.Xoff = W1.Xoff
            W2.X = W1.X
            W2.Top = W1.Top
            W2.Bottom = W1.Bottom
            W2.L = W1.L
            W2.PositionOption = W1.PositionOption
            W2.IsSlave = W1.IsSlave
            W2.UseDifferentWallSections = W1.UseDifferentWallSections
            W2.FIX_ROT_top = W1.FIX_ROT_top
            W2.FIX_ROT_bot = W1.FIX_ROT_bot
            W2.FIX_TR_top = W1.FIX_TR_top
            W2.FIX_TR_bot = W1.FIX_TR_bot
            Dim STmax As Integer
            Try
                ' If IsActive is Nothing, GetUpperBound throws, STmax becomes -1, and W2's stage
                ' arrays are cleared.
                STmax = W1.IsActive.GetUpperBound(0)
            Catch ex As Exception
                STmax = -1
            End Try
            If STmax >= 0 Then
                ReDim W2.IsActive(STmax)
                ' Both arrays are sized from IsActive's bound, so W1.WallProperty must be at least
                ' as long.
                ReDim W2.WallProperty(STmax)
                For icnt = 0 To STmax
                    W2.IsActive(icnt) = W1.IsActive(icnt)
                    W2.WallProperty(icnt) = W1.WallProperty(icnt)
                Next
            Else
                Try
                    W2.IsActive = Nothing
                    W2.WallProperty = Nothing
                Catch ex As Exception
                End Try
            End If

        End Sub
        ''' <summary>
        ''' Any error from CapacityDeepCalcs is shown in a message box and execution carries on to
        ''' lagging design. Any error inside the stage loop ends the remaining stages without
        ''' notice.
        ''' </summary>
        Public Sub CalculateCapacity(ByVal iWEL As Integer, ByRef UserSoilCodeIndex1 As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef WallSections() As Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim iST As Integer
            Dim Active() As Boolean
            Dim iWALL As Integer
            Dim MyCC As MOD_Caver.CaverConcrete
            Dim ActX As Boolean
            Dim MyWREF As Wall
            Dim iEL As Integer
            Dim MyELmax As Integer
            Dim Mox() As Double
            Dim DC_USER As MOD_SoilCodes.General_SoilCode
            Dim iExcTEMP As Integer
            Dim UseWallFS As Boolean
            Dim S_tempForFs As Double
            Dim S_tempForFsDrive As Double
            Dim STmax As Integer
            Try
                CapacityDeepCalcs(DS, DSindex, CC, WallSections, UserSoilCodeIndex1, P3)

            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            S_tempForFsDrive = 1
            Dim DoNotPassUser As Integer = 0
            DC_USER = New MOD_SoilCodes.General_SoilCode(DoNotPassUser)
            Try
                STmax = DS.GetNumberOfStages()
                ' Stages run from 0 to GetNumberOfStages inclusive.
                For iST = 0 To STmax
                    ' The factor starts at 1, takes the stage value from Staging(0), and is
                    ' replaced by the user code's F_Wall when that code has UseWallFS set. A stage
                    ' value of 1.5 and a user value of 1.3 give 1.3.
                    UseWallFS = False
                    S_tempForFs = 1
                    If DS.Staging(0).S(iST).UseWallFS Then
                        UseWallFS = True
                        S_tempForFs = DS.Staging(0).S(iST).FS_STR_Wall
                    End If
                    DS.Return_TempUserCode(iST, UserSoilCodeIndex1, DC_USER)
                    If DC_USER.S(0).UseWallFS Then
                        UseWallFS = True
                        S_tempForFs = DC_USER.S(0).F_Wall
                    End If
                    ' The driving-earth factor is the larger of the wall factor and F_DriveEarth,
                    ' and only when F_DriveEarth exceeds 1. A wall factor of 1.3 with F_DriveEarth
                    ' 1.5 gives 1.5; with F_DriveEarth 0.9 it stays 1.3.
                    S_tempForFsDrive = S_tempForFs
                    If DC_USER.S(0).F_DriveEarth > 1 Then
                        S_tempForFsDrive = Math.Max(S_tempForFsDrive, DC_USER.S(0).F_DriveEarth)
                    End If
                    MOD_Lagging.Lagging_DesignWallElement(Me, WallSections, DS.GetWallSection(WallIndex, P3), iST, DS.Staging(0).S(iST), P3.TimberLaggingSections, P3.ConcreteLaggingSections, DS.ProjectInfo, UseWallFS, S_tempForFsDrive, DS.Staging(WallIndex).Wres, P3)
                Next iST
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' The stage arrays hold STmax+1 entries, so IsActive must cover every stage up to
        ''' GetNumberOfStages.
        ''' </summary>
        Public Sub CapacityDeepCalcs(ByRef DS As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef WSEC() As Wall, ByVal UserSoilCodeIndex1 As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim iST As Integer
            Dim STmax As Integer = DS.GetNumberOfStages
            Dim WallProperty1 As Integer
            Dim Active(STmax) As Boolean
            Dim ActiveUSED(STmax) As Boolean
            Dim UseWallFSbyStage(STmax) As Boolean
            Dim iWALL As Integer
            Dim MyCC As New MOD_Caver.CaverConcrete
            Dim ActX As Boolean
            Dim MyWREF As Wall
            Dim iEL As Integer
            Dim MyELmax As Integer
            Dim Mox() As Double
            Dim MyANCHO As Double
            Dim PosiTipo As Integer
            Dim DC_USER As MOD_SoilCodes.General_SoilCode
            Dim S_tempForFs As Double
            Dim S_tempForFsDrive As Double
            Dim UseWallFS As Boolean
            Dim iExcTEMP As Integer
            For iST = 0 To STmax
                If IsActive(iST) Then
                    ' WallProperty1 ends as the section of the last active stage, and that one
                    ' section is used for all stages below.
                    WallProperty1 = WallProperty(iST)
                    Active(iST) = True
                    ActX = True
                End If
            Next iST
            ' With no active stage, nothing is computed and the element's capacity arrays are left
            ' unchanged.
            If ActX Then
                Dim MyW As New MOD_WallResults.WallResults
                MyWREF = New Wall
                MyELmax = EL.GetUpperBound(0)
                ReDim Mox(MyELmax)
                DC_USER = New MOD_SoilCodes.General_SoilCode(0)
                ' CopyToWall must run before the stage loop, because it sizes every RES array that
                ' the loop writes into.
                CopyToWall(MyW)
                For iST = 0 To STmax
                    If IsActive(iST) AndAlso Active(iST) Then
                        S_tempForFs = 1
                        UseWallFS = False
                        If DS.Staging(0).S(iST).UseWallFS Then
                            UseWallFS = True
                            S_tempForFs = DS.Staging(0).S(iST).FS_STR_Wall
                        End If
                        DS.Return_TempUserCode(iST, UserSoilCodeIndex1, DC_USER)
                        If DC_USER.S(0).UseWallFS Then
                            UseWallFS = True
                            S_tempForFs = DC_USER.S(0).F_Wall
                        End If
                        ' The excavation index is found for each stage and stored in MyW.RES.iExc
                        ' before the capacity updates run.
                        MyW.RES.iExc(iST) = MOD_Walls.Find_iExc(MyW, DS.Staging(WallIndex).S(iST))
                        '--------------------------------------------------------------------------------------------------
                        For iEL = 0 To MyELmax
                            ' Mox carries each element's axial force for this stage into both the
                            ' moment and shear updates.
                            Mox(iEL) = P(iEL, iST)
                        Next iEL
                        '-------------------------------w/o concrete-------------------------------------------
                        CopyWallSection(WSEC(WallProperty1), MyWREF, True, True, True)
                        MOD_DesignSection.PassWallMat(MyWREF, P3.Steel, P3.Concrete, P3.RebarSteel, P3.UserMat)
                        ' Forces must be in MyW.RES before the updates run, and MyW.S is set to
                        ' the section's S.
                        CopyToWallResults(MyW, iST)
                        MyW.S = MyWREF.S
                        Dim WUL As New WallUnbracedLengthTemporary
                        WUL.SetFromWallType(MyW.RES, DS.Supports, WallIndex, iST, DS.Staging(WallIndex).S(iST), MyWREF)
                        Update_WallCapacity_M(MyW.RES, Mox, iST, DS.MyInfo, DS.Staging(WallIndex).MyWall, DS.Staging(WallIndex).S(iST), DS,
                                              P3.Concrete, P3.RebarSteel,
                                              UseWallFS,
                                              S_tempForFs, MyWREF, False, P3, WUL,
                                              WallIndex)
                        Update_WallCapacity_V(MyWREF, Mox, iST, DS, WallIndex, UseWallFS, S_tempForFs, DS.ConcCodeIndex, MyW.RES, False, P3, MyW)
                    End If
                Next iST
                ' Capacities are copied back only for active stages; entries for other stages keep
                ' their earlier values.
                For iST = 0 To STmax
                    If Active(iST) Then
                        CopyWallCapToElement(MyW, iST)
                    End If
                Next iST

            End If
        End Sub
        ''' <summary>
        ''' ReDim without Preserve clears any earlier contents of MyW. Sizes come from IsActive's
        ''' bound (stages) and EL's bound (elements), so both must exist already.
        ''' </summary>
        Public Sub CopyToWall(ByRef myW As MOD_WallResults.WallResults)
            Dim cnt As Integer
            Dim cntEL As Integer
            Dim STmax As Integer = IsActive.GetUpperBound(0)
            Dim ELmax As Integer = EL.GetUpperBound(0)
            ReDim myW.RES.iSUR(STmax)
            ReDim myW.RES.iExc(STmax)
            ReDim myW.RES.P(ELmax, STmax)
            ReDim myW.PaxialCapCompressionGEO(ELmax, STmax)
            ReDim myW.PaxialCapCompressionGEO_DES(ELmax, STmax)
            ReDim myW.PaxialCapTensionGEO(ELmax, STmax)
            ReDim myW.PaxialCapTensionGEO_DES(ELmax, STmax)

            ReDim myW.PaxialBearingCap(STmax)
            ReDim myW.PaxialBearingCap_DES(STmax)
            ReDim myW.RES.EL(ELmax)
            ReDim myW.RES.M(ELmax, STmax)
            ReDim myW.RES.MYY(ELmax, STmax)
            ReDim myW.RES.VI(ELmax, STmax)
            ReDim myW.RES.VJ(ELmax, STmax)
            ReDim myW.RES.VYI(ELmax, STmax)
            ReDim myW.RES.VYJ(ELmax, STmax)
            ReDim myW.RES.MultL(ELmax, STmax)
            ReDim myW.RES.MultR(ELmax, STmax)
            ReDim myW.RES.VultL(ELmax, STmax)
            ReDim myW.RES.VultR(ELmax, STmax)
            ReDim myW.RES.StressCheck(ELmax, STmax)
            ReDim myW.RES.StressCheckV(ELmax, STmax)
            ReDim myW.RES.StressCheckM(ELmax, STmax)
            ReDim myW.RES.SlabIndex(ELmax)
            ReDim myW.RES.DoNotUseBaseWall(ELmax, STmax)
            ReDim myW.RES.MyXML(ELmax, STmax)
            ReDim myW.BaseWallIsActive(STmax)
            myW.RES.Top = Top
            ' L is Top minus Bottom, so a Bottom below Top gives a positive length.
            myW.RES.L = Top - Bottom
            For cnt = 0 To STmax
                myW.BaseWallIsActive(cnt) = IsActive(cnt)
            Next cnt
            For cntEL = 0 To ELmax
                myW.RES.EL(cntEL) = EL(cntEL)
            Next

            ' Each element and stage gets its own new XML result object.
            For cnt = 0 To STmax
                For cntEL = 0 To ELmax
                    myW.RES.MyXML(cntEL, cnt) = New MOD_XmlResults.MyXML_Result
                Next
            Next
        End Sub
        ''' <summary>
        ''' Only the I-end moment MI goes into RES.M; MJ is not passed.
        ''' </summary>
        Public Sub CopyToWallResults(ByRef MyW As MOD_WallResults.WallResults, ByRef iST As Integer)
            Dim cntEL As Integer
            Dim ELmax As Integer = EL.GetUpperBound(0)
            For cntEL = 0 To ELmax
                MyW.RES.P(cntEL, iST) = P(cntEL, iST)
                MyW.RES.M(cntEL, iST) = MI(cntEL, iST)
                MyW.RES.VI(cntEL, iST) = VI(cntEL, iST)
                MyW.RES.VJ(cntEL, iST) = VJ(cntEL, iST)
            Next
        End Sub
        ''' <summary>
        ''' The loop bound comes from W.RES.EL, so the element's capacity arrays must have at least
        ''' that many rows.
        ''' </summary>
        Public Sub CopyWallCapToElement(ByRef W As MOD_WallResults.WallResults, ByRef iST As Integer)
            Dim cntEL As Integer
            Dim ELmax As Integer = W.RES.EL.GetUpperBound(0)
            For cntEL = 0 To ELmax
                MultL(cntEL, iST) = W.RES.MultL(cntEL, iST)
                MultR(cntEL, iST) = W.RES.MultR(cntEL, iST)
                VultL(cntEL, iST) = W.RES.VultL(cntEL, iST)
                VultR(cntEL, iST) = W.RES.VultR(cntEL, iST)
                StressCheck(cntEL, iST) = W.RES.StressCheck(cntEL, iST)
                StressCheckM(cntEL, iST) = W.RES.StressCheckM(cntEL, iST)
                StressCheckV(cntEL, iST) = W.RES.StressCheckV(cntEL, iST)
            Next
        End Sub
        ''' <summary>
        ''' Only the shear capacities and the shear check are copied back; moment values stay as
        ''' they were.
        ''' </summary>
        Public Sub CopyWallCapToElementShearOnly(ByRef W As MOD_WallResults.WallResults, ByRef iST As Integer)
            Dim cntEL As Integer
            Dim ELmax As Integer = W.RES.EL.GetUpperBound(0)
            For cntEL = 0 To ELmax
                VultL(cntEL, iST) = W.RES.VultL(cntEL, iST)
                VultR(cntEL, iST) = W.RES.VultR(cntEL, iST)
                StressCheckV(cntEL, iST) = W.RES.StressCheckV(cntEL, iST)
            Next
        End Sub
        ''' <summary>
        ''' Divides the stage's left and right moment capacities by FS, row count taken from MI. A
        ''' capacity of 300 with FS 1.5 becomes 200, and each further call divides again. Because
        ''' the division is on Doubles, FS = 0 gives Infinity or NaN and does not throw.
        ''' </summary>
        Public Sub Mcap_DIVIDE(ByVal MyN As Integer, ByVal FS As Double)
            Dim cntEL As Integer
            For cntEL = 0 To MI.GetUpperBound(0)
                MultL(cntEL, MyN) = MultL(cntEL, MyN) / FS
                MultR(cntEL, MyN) = MultR(cntEL, MyN) / FS
            Next cntEL
        End Sub
        ''' <summary>
        ''' Does the same for the shear capacities, with the row count taken from VI.
        ''' </summary>
        Public Sub Vcap_DIVIDE(ByVal MyN As Integer, ByVal FS As Double)
            Dim cntEL As Integer
            For cntEL = 0 To VI.GetUpperBound(0)
                VultL(cntEL, MyN) = VultL(cntEL, MyN) / FS
                VultR(cntEL, MyN) = VultR(cntEL, MyN) / FS
            Next cntEL
        End Sub
    End Class


End Module

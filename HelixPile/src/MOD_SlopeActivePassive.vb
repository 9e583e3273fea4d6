' Prepares and checks a design section before the active and passive slope analysis, and starts
' the automatic search for the critical active sliding surface. The module-level subs reset the
' per-stage active and passive calculators and XML result holders, and copy seismic, soil-code and
' tieback settings from the left wall (index 0) to any right walls. ExamineVersionLimitations
' counts license violations, and the marker-file subs switch global version flags.
' CriticalFailureSearch configures the slope object SL from stage and limit fields. Its short
' AnalyzeActiveSurfaceAutoIteration overload then delegates to the long one, which delegates to
' AnalyzeActiveSurfaceAutoIterationFull.
Imports System.Numerics
Imports DeepEx2
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_SlopeStabl
Imports MathNet.Numerics
Imports ZedGraph

Partial Module MOD_SlopeActivePassive

    ''' <summary>
    ''' Marks every stage's active and passive calculators as not calculated, so the next run
    ''' recomputes them. A missing calculator is created from ProjectInfo. Wall 0 is always
    ''' processed and wall 1 only when UseRightWall is set. Loops run to GetNumberOfStages
    ''' inclusive.
    ''' </summary>
    Public Sub ActivePassiveAutoSearchResetCalc(ByRef DS As MOD_DesignSection.DesignSection)

        'ACTIVE:
        For J As Integer = 0 To DS.GetNumberOfStages()
            ' An existing calculator keeps its other state; only its IsCalculated flag is cleared.
            If DS.Staging(0).S(J).ActiveCFS IsNot Nothing Then
                DS.Staging(0).S(J).ActiveCFS.IsCalculated = False
            Else
                ' A calculator is created only when the slot is Nothing, so later code can rely on
                ' ActiveCFS and PassiveCFS being set for each stage.
                DS.Staging(0).S(J).ActiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
            End If

            If DS.Staging(0).S(J).PassiveCFS IsNot Nothing Then
                DS.Staging(0).S(J).PassiveCFS.IsCalculated = False
            Else
                DS.Staging(0).S(J).PassiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
            End If
        Next
        ' Only Staging(1) is handled here, not any higher wall index.
        If DS.UseRightWall Then
            For J As Integer = 0 To DS.GetNumberOfStages()
                If DS.Staging(1).S(J).ActiveCFS IsNot Nothing Then
                    DS.Staging(1).S(J).ActiveCFS.IsCalculated = False
                Else
                    DS.Staging(1).S(J).ActiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
                End If

                If DS.Staging(1).S(J).PassiveCFS IsNot Nothing Then
                    DS.Staging(1).S(J).PassiveCFS.IsCalculated = False

                Else
                    DS.Staging(1).S(J).PassiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
                End If
            Next
        End If
    
    End Sub


    '16.11
    Public Sub ResetXMLcalcsForDS(ByRef DS As DesignSection)
        ' Walls and stages both run from 0 up to the returned counts inclusive, giving each stage
        ' a fresh result object.
        For K As Integer = 0 To DS.GetNumberOfWalls()
            For J = 0 To DS.GetNumberOfStages() 'WE NEED TO RESET XML HERE TO PREVENT ERRORS!!!!
                DS.Staging(K).S(J).MyXML = New MOD_XmlResults.MyXML_Result
            Next
        Next
    End Sub


    ''' <summary>
    ''' Copies per-stage settings from wall 0 onto walls 1 through GetNumberOfWalls, so both walls
    ''' are analysed with the same seismic, soil-code and tieback choices. It does nothing unless
    ''' UseRightWall is True.
    ''' </summary>
    Public Sub CopyCodeCasesToRightWalls(ByRef DS As DesignSection)
        Try
            If DS.UseRightWall = True Then
                For K = 1 To DS.GetNumberOfWalls
                    For J = 0 To DS.GetNumberOfStages()
                        ' Stage J of each right wall takes the values of stage J of the left wall,
                        ' so both walls must have the same stage count.
                        DS.Staging(K).S(J).EQ_Use = DS.Staging(0).S(J).EQ_Use
                        DS.Staging(K).S(J).EQ_ax = DS.Staging(0).S(J).EQ_ax
                        DS.Staging(K).S(J).EQ_ay = DS.Staging(0).S(J).EQ_ay
                        DS.Staging(K).S(J).EQ_Method = DS.Staging(0).S(J).EQ_Method
                        DS.Staging(K).S(J).EQ_WallIsRigid = DS.Staging(0).S(J).EQ_WallIsRigid

                        DS.Staging(K).S(J).SoilCode_Case = DS.Staging(0).S(J).SoilCode_Case
                        DS.Staging(K).S(J).SoilCode_Index = DS.Staging(0).S(J).SoilCode_Index
                        DS.Staging(K).S(J).SoilCode_Use = DS.Staging(0).S(J).SoilCode_Use
                        DS.Staging(K).S(J).UseMultipleCodes = DS.Staging(0).S(J).UseMultipleCodes

                        DS.Staging(K).S(J).FS_TiebackGEO = DS.Staging(0).S(J).FS_TiebackGEO
                        DS.Staging(K).S(J).FS_TiebackSTR = DS.Staging(0).S(J).FS_TiebackSTR
                        DS.Staging(K).S(J).Use_UserTiebackGEOFS = DS.Staging(0).S(J).Use_UserTiebackGEOFS
                        DS.Staging(K).S(J).TiebackSTRmode = DS.Staging(0).S(J).TiebackSTRmode


                        ' The inner Try is per stage, so a failure in cloning MultCode leaves that
                        ' stage's old list and lets the remaining stages copy. Any other error
                        ' ends the whole copy through the outer Try.
                        Try
                            DS.Staging(K).S(J).MultCode = MOD_StageClass.MultCodeUse.CloneList(DS.Staging(0).S(J).MultCode)

                        Catch ex As Exception

                        End Try

                    Next
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub


#Region "VersionLimitations"

    ''' <summary>
    ''' Returns the number of license violations found, or 0 when none apply. The messages are shown
    ''' in TXT_Msg and a message box. A gravity-wall-only license and a limited version each return
    ''' as soon as they fail, before the demo checks run.
    ''' </summary>
    Public Function ExamineVersionLimitations(ByRef DS As DesignSection, ByRef TXT_Msg As TextBox, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Integer
        Dim MyErr As Integer = 0
        Dim MyMsg As String
        ' Under the gravity-wall-only license, each wall 0..N lacking UseRT_Wall adds one error,
        ' and having any support adds another.
        If Enable_RT_WallOnly Then
            Dim N As Integer = DS.GetNumberOfWalls()
            For J As Integer = 0 To N
                If Not DS.Staging(J).MyWall.UseRT_Wall Then
                    MyErr += 1
                    MyMsg += "Wall: " & CStr(J) & ", is not gravity wall. Only gravity wall model is activated." & vbCrLf
                    MyMsg += "Model will not be analysed." & vbCrLf
                End If
            Next

            Try
                ' Count - 1 >= 0 means at least one support exists. The Try swallows the exception
                ' raised when Supports is Nothing.
                If DS.Supports.Count - 1 >= 0 Then
                    MyErr += 1
                    MyMsg += "Enabling only the gravity wall option does not allow use of supports & piles." & vbCrLf

                End If
            Catch ex As Exception

            End Try


            ' An early return here means the limited-version and demo checks are not reached.
            If MyErr > 0 Then
                Update_TXTbox(TXT_Msg, MyMsg)
                Beep()
                MsgBox(MyMsg, vbOKOnly, MyProgName & ": ONLY RETAINING WALL IS ENABLED. LICENSE LIMITATIONS.")
                Return MyErr
            End If


        End If

        ' ExamineLimitedVersion fills MyMsg and returns True on a violation, giving a result of 1.
        If EnableLimitedVersion Then
            MyMsg = ""
            If DS.ExamineLimitedVersion(MyMsg) Then
                MyErr += 1
                MsgBox(MyMsg, vbOKOnly, MyProgName & ":  Limited version")
                Return MyErr
            End If
        End If


        ' Demo checks are skipped when the gravity-wall-only license is active, because that case
        ' was handled above.
        If VersionDemo And Not Enable_RT_WallOnly Then
            MyErr = 0
            Dim N As Integer

            ' The soil-layer count comes from the boring selected by DS.BoringIndex in the 3D
            ' project.
            If P3.Borings(DS.BoringIndex).Nlayers() > 1 Then
                MyErr += 1
                MyMsg = "Demo version does not allow more than one soil layer." & vbCrLf
            End If

            Try
                ' Count - 1 > 1 is true from three supports; for example 3 supports gives 2 > 1.
                If DS.Supports.Count - 1 > 1 Then
                    MyErr += 1
                    MyMsg += "Demo version does not allow more than two supports." & vbCrLf
                End If
            Catch ex As Exception

            End Try

            If (DS.Auto_Redesign_Supports) Then
                MyErr += 1
                MyMsg += "Demo version does not allow automatic support redesign." & vbCrLf
            End If

            If (DS.Auto_Redesign_Wall) Then
                MyErr += 1
                MyMsg += "Demo version does not allow automatic wall redesign." & vbCrLf
            End If

            If DS.DEEP_RED.Use_Toe_FS Then
                MyErr += 1
                MyMsg += "Demo version does not allow automatic toe embedment redesign." & vbCrLf
            End If

            Try
                If P3.Buildings.Count > 0 Then
                    MyErr += 1
                    MyMsg += "Demo version does not allow use of 3D buildings" & vbCrLf
                End If
            Catch ex As Exception

            End Try

            Try
                N = DS.GetNumberOfStages()
                For J As Integer = 0 To N
                    If DS.Staging(0).S(J).SoilCode_Use Then
                        MyErr += 1
                        MyMsg += "Demo version does not allow use of soil code reduction factors." & vbCrLf
                        ' When any stage uses soil codes, the jump passes over the two-wall check,
                        ' so that case adds only the soil-code message.
                        GoTo NextJ
                    End If
                Next
                If DS.UseRightWall Then
                    MyErr += 1
                    MyMsg += "Demo version does not allow analysis with two walls." & vbCrLf
                End If
NextJ:
            Catch ex As Exception

            End Try


            If DS.STAT_Use Then
                MyErr += 1
                MyMsg += "Demo version does not allow statistical Monte Carlo Simulation." & vbCrLf
            End If


            N = DS.GetNumberOfWalls
            For K = 0 To N
                ' Each wall with WallType 7 adds its own error, so two such walls add two.
                If DS.Staging(K).MyWall.WallType = 7 Then
                    MyErr += 1
                    MyMsg += "Demo version does not allow using gravity-retaining wall." & vbCrLf
                End If
            Next


            ' This also fires for two supports, while three or more additionally hit the earlier
            ' check, adding two errors.
            If DS.Supports.Count <> 0 Then
                If DS.Supports.Count > 1 Then
                    MyErr += 1
                    MyMsg += "Demo version does not more than one supports" & vbCrLf
                End If
            End If

            ' The depth limit is 15 length units, lowered to 5 when UnitSystem is above 1.
            Dim MyMaxDepth As Double = 15
            Dim MyExcavation As Double
            If DS.ProjectInfo.UnitSystem > 1 Then MyMaxDepth = 5
            N = DS.GetNumberOfStages()
            For J As Integer = 0 To N
                ' Each stage's depth is the absolute Y difference between the last left-surface
                ' point and the first right-surface point, and the maximum is kept. For example, Y
                ' 0 and Y -6 gives 6, which fails a limit of 5.
                MyExcavation = Math.Max(MyExcavation, Math.Abs(DS.Staging(0).S(J).SurfaceL(DS.Staging(0).S(J).SurfaceL.GetUpperBound(0)).Y - DS.Staging(0).S(J).SurfaceR(0).Y))
            Next

            If MyExcavation > MyMaxDepth Then
                MyErr += 1
                MyMsg += "Demo version does not allow excavation depth greater than " & CStr(Math.Round(MyMaxDepth, 3)) & DS.ProjectInfo.UnitL & vbCrLf
            End If

            If MyErr > 0 Then
                Update_TXTbox(TXT_Msg, MyMsg)
                Beep()
                MsgBox(MyMsg, vbOKOnly, MyProgName & ": DEMO VERSION LIMITATIONS")
            End If

        End If
        Return MyErr
    End Function


    ''' <summary>
    ''' Each of these subs sets its global flag to True when a marker file exists under
    ''' ParentDirectory\TXTdata and never sets it back to False. ParentDirectory is joined without a
    ''' separator, so it must already end with one.
    ''' </summary>
    Public Sub Exbtvrbychkfil()
        If My.Computer.FileSystem.FileExists(ParentDirectory & "TXTdata\Exbtvrbychkfil.txt") Then VersionBeta = True
    End Sub

    Public Sub Exextdmvrbychkfil()
        If My.Computer.FileSystem.FileExists(ParentDirectory & "TXTdata\Extdmvrbychkfil.txt") Then VersionIsExtendedDEMO = True
    End Sub

    Public Sub ExCNvrbychkfil()
        If My.Computer.FileSystem.FileExists(ParentDirectory & "TXTdata\Excnvrbychkfil.txt") Then IsFixedLanguageCN = True
    End Sub

#End Region

    Partial Public Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface

#Region "AllVariablesDeclaration"
        'all varaibles for 1D, 2D & 3D  - ONLY ACTIVE & PASSIVE

        Public PTbase As MODgraphs.Dpoint
        ''' <summary>
        ''' These fields hold the search limits, increments and results that the auto-iteration subs
        ''' read and write for one active or passive search.
        ''' </summary>
        Public SlopeStabIsCalculated As Boolean 'check if slope has been calculated
        Public SLPcrit As MOD_SlopeStabl.SlopePoint
        Public XlimitMIN As Double
        Public XlimitMAX As Double
        Public nPoints As Integer 'Number of points along circles
        Public MyDXtol As Double 'For saw tooth surface - this is the dx tolerance
        Public MyDXstart As Double
        Public DXslice As Double
        Public FX As Double ' factor of safety (always min one)
        Public FXnoEQ As Double 'used to store FX for Static condition (before seismic)
        Public FX_EQ As Double 'used to store FX for Static condition (after seismic)
        Public Zact As Double 'active depth limit
        Public MySurface As MOD_SlopeStabl.SlidingSurface 'TEMP STORAGE FOR CUSTOM SURFACE?
        Public ThrustIsCalculated As Boolean
        Public MyRS_Side As Integer 'Minimum READY State
        Public MyDetect As MOD_NewDrawingFunctions.DetectionPath
        Public Is3D As Boolean
        Public Width3D As Double

        Public UseSVE3DLimit As Boolean = False
        Public SVE3Dmax As Double 'GEOs VE maximum limit for 3D model
        Public IncludeNailsInRes As Boolean ' for the limit equilibrum analysis we are to include the nails or not?

        'NEW: Support for different initial slope lengths increments:
        Public InitialIncrementType As Integer = 1 ' 0- Equal, 1=Exponential
        ''' <summary>
        ''' Constants for InitialIncrementType: 0 gives equal increments and 1 gives exponential
        ''' ones scaled by StepIncrement.
        ''' </summary>
        Public Const InitialIncrement_Equal = 0
        Public Const InitialIncrement_Exponential = 1
        Public StepIncrement As Double = 1.25 'this is increment for every next circle increase for exponential increment!
        'METHOD FOR SEARCH:

        ''ANALYSIS METHOD:
        Public SearchAlgorithm As Integer = 0
        ''' <summary>
        ''' Constants for SearchAlgorithm. The default value, 0, selects auto-iteration.
        ''' </summary>
        Public Const SearchAlg_AutoIteration = 0
        Public Const SearchAlg_SimulatedAnnealing = 1
        Public Const SearchAlg_PSO = 2
        ''' <summary>
        ''' SASpeedMode takes one of the four SASpeed constants and starts at the fast setting.
        ''' </summary>
        Public SASpeedMode As Integer = 1
        Public Const SASpeed_Fast As Integer = 1
        Public Const SASpeed_Balanced As Integer = 2
        Public Const SASpeed_Thorough As Integer = 3
        Public Const SASpeed_MaxQuality As Integer = 4
        Private MyForcePSOStats As ForcePSO_Statistics
        Private GlobalBestSurface As ModBorings.SurfaceLine
        Private GlobalBestForce As Double
        Private ForcePSO_Random As New System.Random

#End Region

#Region "AutoIterationSearchSubs"
        'Main Initialization sub for Automated Op[timization analysis]
        Public Sub AnalyzeActiveSurfaceAutoIteration(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)
            ''+++++++++++++++++++++
            'Perform numerical integration to find active condition
            ''+++++++++++++++++++++
            'OptUseEQK = True otherwise this is error.

            ThrustIsCalculated = False
            ' FX and ThrustIsCalculated are cleared first, so a failed search cannot leave results
            ' from an earlier run.
            FX = 0
            ' The temporary code is reset, then filled for stage MyN and the current user soil
            ' case before the search uses it.
            Dim tempUserCode As New MOD_SoilCodes.General_SoilCode
            MOD_SoilCodes.Reset_SoilCode(tempUserCode)
            Dim UserSoilCase1 As Integer = DS.Return_CurrentUserSoilCode()
            DS.Return_TempUserCode(MyN, UserSoilCase1, tempUserCode)
            ' The search works on the section's first slope object, held in SL.
            SL = DS.SlopeSR(0)
            ' The same start step, MyDXstart, is used for both X and Y auto increments.
            SL.AUTO_DXi = MyDXstart
            SL.AUTO_DYi = MyDXstart
            SL.AUTO_nP = nPoints
            ' DXslice caps the slice width only when positive; for example, with SL.DX 0.5 and
            ' DXslice 0.2, SL.DX becomes 0.2, and with DXslice 0 it stays 0.5.
            If DXslice > 0 Then SL.DX = Math.Min(SL.DX, DXslice)

            ' A 1000-iteration cap is used here for the calculation run.
            SL.AUTO_MaxIter = 1000 'limit?
            'maxiter (50 default) normal for manual input or 1000 is for calculation.

            SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, SL, P3)
            ' The 3D limits are read only after SetOutOfPlane3Dlimits runs, since that call sets
            ' them for this stage and wall.
            Dim MyYmin As Double = YlimMIN
            Dim MyYmax As Double = YlimMax
            Dim MyXground() As Double 'complete global  ground surface
            Dim MyYground() As Double
            ' After the ground arrays are built, the call delegates to the full overload with
            ' UseSlopeCodeB False.
            Call MOD_SlopeStabl.SlidingSurface.SetGroundSurfaceArray(MyN, DS, MyXground, MyYground, True)

            ' this function is to used in case the X-left is searching for minimum Active pressure
            AnalyzeActiveSurfaceAutoIteration(MyN, DS, tempUserCode, MyB, MySoils, SF, TXT_Up, UserSoilCase1, MyXground, MyYground, False, MyYmin, MyYmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)

        End Sub


        'Main  sub for Automated Optimization analysis - estimate lowest FS and critical surface
        Public Sub AnalyzeActiveSurfaceAutoIteration(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As TextBox,
                                                     ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)
            ''+++++++++++++++++++++
            'Perform numerical integration to find active condition
            ''+++++++++++++++++++++
            'OptUseEQK = True otherwise this is error.

            'Becauyse There are different ways to detect SrcpMin in left side, this section should be revised so that incase 
            'to determine left side, SrcpMin will not be interrupted!

            If DR_Side <= 0 Then
                ' When DR_Side <= 0, the left end of the surface is searched between XlimitMIN and
                ' XlimitMAX and the right end is pinned at PTbase.X. For example, limits -20 and
                ' -2 with PTbase.X 0 search the left end over [-20, -2]. Otherwise the roles of
                ' the two ends are swapped.
                SL.AUTO_XLmin = XlimitMIN
                SL.AUTO_XLmax = XlimitMAX
                SL.AUTO_XRmax = PTbase.X
                SL.AUTO_XRmin = PTbase.X
            Else
                SL.AUTO_XLmax = PTbase.X
                SL.AUTO_XLmin = PTbase.X
                SL.AUTO_XRmin = XlimitMIN
                SL.AUTO_XRmax = XlimitMAX
            End If
            SL.AUTO_Use = True
            SL.Type = 1

            Dim MySLsurfaces As New ModBorings.SurfaceLine
            Dim TEMPSL As New ModBorings.SurfaceLine

            ' With a custom surface, the stage's first CustomSlopeSurface is passed as the
            ' starting line; otherwise an empty SurfaceLine is passed.
            If OptUseCustomSurface Then
                AnalyzeActiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, Me.DR_Side, MyB, MySoils, Windex, SF, TXT_Up, UserSoilCase1, DS.UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, DS.Staging(0).S(MyN).CustomSlopeSurface(0), MyScratch, OptRecordScratch, P3, False, False)
            Else
                AnalyzeActiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, Me.DR_Side, MyB, MySoils, Windex, SF, TXT_Up, UserSoilCase1, DS.UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, TEMPSL, MyScratch, OptRecordScratch, P3, False, False)
            End If
            ' This runs only after the full search returns, so whatever Copy takes from this
            ' object reflects the finished search.
            Copy(Me, SF)


        End Sub

#End Region

    End Class

End Module

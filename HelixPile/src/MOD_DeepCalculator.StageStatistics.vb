' Reduces the results of repeated wall analyses into per-stage statistics, and then into
' confidence values for each stage. CALC_StageStatistics is called once per sample index nI. It
' writes moment, shear, displacement, settlement and reaction extremes, plus factors of safety and
' a failure flag, into each stage's STAT(nI) record. Once every sample has been recorded,
' CALC_ConfidenceLevels runs CALC_StageConfidenceLevels for each stage. That method gathers one
' quantity across all STAT entries, passes it to Calculate_ConfidenceLevels and stores the
' returned bound in STAT_ConfidenceParameters. The SpringHasFailed flag links the two steps: the
' first sets it per sample, and the second drops flagged samples in the springs and FE branches.
Imports System.Drawing.Imaging
Imports DeepEx.RDMnet
Imports System.Runtime.ConstrainedExecution
Imports DeepEx.HelixVariables
Imports DeepEx
Imports DeepEx.UserVariables
Imports DeepEx.ReservoirCalculator
Imports DeepEx.PolygonGeometry
Imports DeepEx.PolygonOperators
Imports DeepEx.HD2DGeometry
Imports DevExpress.DXperience.Demos

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Column iteratr of the MyW result matrices belongs to stage iteratr, and row j walks the
    ''' positions along the wall. Each stage's STAT must already hold an entry nI. That entry's Rmax
    ''' and Rmin arrays need a slot for every support index.
    ''' </summary>
    Public Sub CALC_StageStatistics(ByRef ST As List(Of Stage), ByRef MyW As WallResults, ByRef SP As List(Of Support),
                                   nI As Integer, ByRef UseSprings As Boolean, ByRef MyScratch As ScratchWriter, ByRef DS As DesignSection)
        Dim j, iteratr, SupportCount As Integer
        Dim vTemp, vTempI As Double
        ' SupportCount is an upper index, so it is -1 for an empty support list, which makes the
        ' reaction block below skip.
        SupportCount = SP.Count - 1
        For iteratr = 0 To ST.Count - 1
            ' Both accumulators start at 0, so Mmax is never below zero and Mmin never above zero.
            ' For example, moments -3 and 2 with S = 1 give negated values 3 and -2, so Mmax = 3
            ' and Mmin = -2. Moments that are all negative would leave Mmin at 0.
            vTemp = 0
            vTempI = 0
            ' The row count comes from the bound of M and is reused for dx, VJ and VI, so those
            ' arrays need at least as many rows as M.
            For j = 0 To MyW.RES.M.GetUpperBound(0)
                vTemp = Math.Max(-MyW.RES.M(j, iteratr) / MyW.S, vTemp)
                vTempI = Math.Min(-MyW.RES.M(j, iteratr) / MyW.S, vTempI)
            Next j
            ST(iteratr).STAT(nI).Mmax = vTemp
            ST(iteratr).STAT(nI).Mmin = vTempI
            vTemp = 0
            vTempI = 0
            For j = 0 To MyW.RES.M.GetUpperBound(0)
                ' Displacements are taken as they are, without the division by MyW.S that the
                ' moments and shears get.
                vTemp = Math.Max(MyW.dx(j, iteratr), vTemp)
                vTempI = Math.Min(MyW.dx(j, iteratr), vTempI)
            Next j
            ST(iteratr).STAT(nI).Dmax = vTemp
            ST(iteratr).STAT(nI).Dmin = vTempI
            vTemp = 0
            vTempI = 0
            For j = 0 To MyW.RES.M.GetUpperBound(0)
                ' The two end shears are scanned separately as absolute values and then combined.
                ' Vmax is therefore the largest magnitude at either end of any row, divided by S,
                ' and it is never negative.
                vTemp = Math.Max(Math.Abs(MyW.RES.VJ(j, iteratr)) / MyW.S, vTemp)
                vTempI = Math.Max(Math.Abs(MyW.RES.VI(j, iteratr)) / MyW.S, vTempI)
            Next j
            ST(iteratr).STAT(nI).Vmax = Math.Max(vTemp, vTempI)

            ' -1 marks a factor of safety that was not requested. CALC_StageConfidenceLevels only
            ' reads FSembed, FSpass and FSrot when the same Use_FS flag is set, so these markers
            ' do not enter those calculations.
            If ST(iteratr).Use_FS_Embed = True Then ST(iteratr).STAT(nI).FSembed = ST(iteratr).ToeFSembed Else ST(iteratr).STAT(nI).FSembed = -1
            If ST(iteratr).Use_FS_PAS = True Then ST(iteratr).STAT(nI).FSpass = ST(iteratr).ToeFSpas Else ST(iteratr).STAT(nI).FSpass = -1
            If ST(iteratr).Use_FS_ROT = True Then ST(iteratr).STAT(nI).FSrot = ST(iteratr).ToeFSrot Else ST(iteratr).STAT(nI).FSrot = -1

            ' The basal factor is only copied when it was both requested and computed. The
            ' confidence step tests the same pair of flags.
            If ST(iteratr).Calculate_BasalFS And ST(iteratr).FS_BasalIsCalculated Then ST(iteratr).STAT(nI).FSbasal = ST(iteratr).FS_BasalStability Else ST(iteratr).STAT(nI).FSbasal = -1
            ' The slope factor comes from SLPcrit.FSrot only when slope analysis was requested and
            ' computed and SLPcrit reports that FSrot exists. Every other combination stores -1.
            If ST(iteratr).SlopeStabIsCalculated And ST(iteratr).AnalyzeSlopeStability Then
                If ST(iteratr).SLPcrit.FSrotExists Then
                    ST(iteratr).STAT(nI).FSslope = ST(iteratr).SLPcrit.FSrot
                Else : ST(iteratr).STAT(nI).FSslope = -1
                End If
            Else : ST(iteratr).STAT(nI).FSslope = -1
            End If

            ' Dvmax is reset and rescanned only when settlement was requested and computed;
            ' otherwise STAT(nI).Dvmax keeps its earlier content. Starting the scan at 0 means
            ' that all-negative settlements give 0.
            If ST(iteratr).SETTL_Calculated And ST(iteratr).SETTL_Calc Then
                ST(iteratr).STAT(nI).Dvmax = 0
                For j = 0 To ST(iteratr).SETTL_dv.GetUpperBound(0)
                    ST(iteratr).STAT(nI).Dvmax = Math.Max(ST(iteratr).STAT(nI).Dvmax, ST(iteratr).SETTL_dv(j))
                Next j
            End If

            ' Each of the five factor messages checks for a writer separately, so passing Nothing
            ' for MyScratch simply suppresses the output.
            If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Statistical Embedmened Factor of Safety: FSembed= " & ST(iteratr).STAT(nI).FSembed)
            If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Statistical Passive Factor of Safety: FSpass= " & ST(iteratr).STAT(nI).FSpass)
            If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Statistical Rotation Factor of Safety: FSrot= " & ST(iteratr).STAT(nI).FSrot)
            If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Statistical Basal Factor of Safety: FSbas= " & ST(iteratr).STAT(nI).FSbasal)
            If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Statistical Slope Factor of Safety: FSslope= " & ST(iteratr).STAT(nI).FSslope)

            ' Only supports active in this stage are updated; inactive ones leave Rmax(j) and
            ' Rmin(j) untouched for this sample.
            If SupportCount >= 0 Then
                For j = 0 To SupportCount
                    If SP(j).IsActive(iteratr) Then
                        ' Each reaction is compared with the value already held in Rmax(j) or
                        ' Rmin(j). The division by SP(j).S is applied to the result of that
                        ' comparison.
                        ST(iteratr).STAT(nI).Rmax(j) = Math.Max(ST(iteratr).STAT(nI).Rmax(j), SP(j).Fx(iteratr)) / SP(j).S
                        ST(iteratr).STAT(nI).Rmin(j) = Math.Min(ST(iteratr).STAT(nI).Rmin(j), SP(j).Fx(iteratr)) / SP(j).S
                    End If
                Next
            End If
            ' SpringHasFailed records whether the spring solution was calculated for this stage
            ' and sample. CALC_StageConfidenceLevels later leaves flagged samples out. When
            ' UseSprings is False, the flag keeps its previous value unless the FE block below
            ' sets it.
            If UseSprings Then
                If ST(iteratr).SpringIsCalculated Then ST(iteratr).STAT(nI).SpringHasFailed = False _
                    Else ST(iteratr).STAT(nI).SpringHasFailed = True
            End If

            ' This check runs after the spring check, so when both apply the FE result decides the
            ' flag. Only DS.Staging(0) is consulted, indexed by stage.
            If DS.UseFE And ModMain.Enable_FEM Then
                If DS.Staging(0).S(iteratr).FEM_IsCalculated Then
                    ST(iteratr).STAT(nI).SpringHasFailed = False
                Else : ST(iteratr).STAT(nI).SpringHasFailed = True
                End If
            End If

        Next iteratr

    End Sub
    ''' <summary>
    ''' Summarises one stage over every sample from index 0 to the upper bound of ST.STAT, writing
    ''' into ST.STAT_ConfidenceParameters. MyN is the stage's index and is used only to test support
    ''' activity. For each quantity, MyT is filled and Calculate_ConfidenceLevels is called, and
    ''' MyDB and UB are read back afterwards. Maximum-type quantities (Mmax, Vmax, Dmax, Dvmax,
    ''' Rmax) take MyDB, while Mmin, Dmin, Rmin and every factor of safety take UB. The
    ''' conventional, springs and FE branches run in that order when enabled, and a later branch
    ''' overwrites an earlier one's results.
    ''' </summary>
    Public Sub CALC_StageConfidenceLevels(ByVal MyN As Integer, ByRef ST As Stage, ByRef MyW As WallResults,
                                          ByRef SP As List(Of Support), ByVal MyConf As Double, ByRef DS As DesignSection)
        Dim m, i, j, supportCount As Integer
        Dim MyT() As Double
        Dim tCount As Integer
        Dim countActive As Integer
        Dim countFailed As Integer = 0
        Dim MyDB, UB As Double

        ' tCount is an upper index: five recorded samples give tCount = 4 and a MyT of five slots.
        tCount = ST.STAT.GetUpperBound(0)
        ' The result arrays get one slot per entry of SP, each starting at 0. Any exception raised
        ' while sizing them is discarded, and the method carries on.
        Try
            m = SP.Count - 1
            If m >= 0 Then
                ReDim ST.STAT_ConfidenceParameters.Rmax(m)
                ReDim ST.STAT_ConfidenceParameters.Rmin(m)
            End If
        Catch ex As Exception
        End Try


        ' The conventional path uses every sample, and countFailed stays 0, so no sample is
        ' reported as excluded. Only this branch also summarises the basal and slope factors.
        If DS.UseConventional Then
            ReDim MyT(tCount)
            For i = 0 To tCount : MyT(i) = ST.STAT(i).Mmax : Next i
            ' Only the Mmax call decides STAT_ConfidenceParameters.SpringHasFailed; the return
            ' values of the later calls are ignored.
            If Not Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB) Then ST.STAT_ConfidenceParameters.SpringHasFailed = True _
                Else ST.STAT_ConfidenceParameters.SpringHasFailed = False
            ST.STAT_ConfidenceParameters.Mmax = MyDB
            For i = 0 To tCount : MyT(i) = ST.STAT(i).Mmin : Next i
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Mmin = UB
            For i = 0 To tCount : MyT(i) = ST.STAT(i).Vmax : Next i
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Vmax = MyDB
            For i = 0 To tCount : MyT(i) = ST.STAT(i).Dmax : Next i
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Dmax = MyDB
            For i = 0 To tCount : MyT(i) = ST.STAT(i).Dmin : Next i
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Dmin = UB
            ' Both outputs are cleared before the optional quantities. Nothing clears them between
            ' the earlier calls in this branch.
            MyDB = 0 : UB = 0
            If ST.SETTL_Calculated And ST.SETTL_Calc Then
                For i = 0 To tCount : MyT(i) = ST.STAT(i).Dvmax : Next i
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.Dvmax = MyDB
            End If
            If ST.Use_FS_Embed Then
                For i = 0 To tCount : MyT(i) = ST.STAT(i).FSembed : Next i
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSembed = UB
            End If
            If ST.Use_FS_ROT Then
                For i = 0 To tCount : MyT(i) = ST.STAT(i).FSrot : Next i
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSrot = UB
            End If
            If ST.Use_FS_PAS Then
                For i = 0 To tCount : MyT(i) = ST.STAT(i).FSpass : Next i
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSpass = UB
            End If
            If ST.Calculate_BasalFS And ST.FS_BasalIsCalculated Then
                For i = 0 To tCount : MyT(i) = ST.STAT(i).FSbasal : Next i
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSbasal = UB
            End If
            If ST.AnalyzeSlopeStability And ST.SlopeStabIsCalculated Then
                For i = 0 To tCount : MyT(i) = ST.STAT(i).FSslope : Next i
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSslope = UB
            End If
            ' Supports are counted from DS.Supports but read from SP, so the two lists are paired
            ' by index. Any exception inside this block ends the support loop without a message.
            Try
                supportCount = DS.Supports.Count - 1
                If supportCount >= 0 Then
                    For j = 0 To supportCount
                        ' Supports inactive in stage MyN keep the value set when the arrays were
                        ' sized, which is 0.
                        If SP(j).IsActive(MyN) Then
                            For i = 0 To tCount : MyT(i) = ST.STAT(i).Rmax(j) : Next i
                            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                            ST.STAT_ConfidenceParameters.Rmax(j) = MyDB
                            For i = 0 To tCount : MyT(i) = ST.STAT(i).Rmin(j) : Next i
                            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                            ST.STAT_ConfidenceParameters.Rmin(j) = UB
                        End If
                    Next j
                End If
            Catch ex As Exception
            End Try
        End If
        ' Only samples whose SpringHasFailed is False enter MyT, and countFailed tells
        ' Calculate_ConfidenceLevels how many were dropped. For example, with tCount = 4 and
        ' samples 1 and 3 flagged, countActive steps 0, 1, 2. MyT then holds samples 0, 2 and 4,
        ' and countFailed is 2.
        If DS.UseSprings Then
            ReDim MyT(tCount)
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                ' Everything after Then on this logical line forms the Then part. MyT grows one
                ' slot per kept sample, so its length matches the kept count whenever at least one
                ' sample passes.
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Mmax _
                Else countFailed += 1
            Next i
            ' As in the conventional branch, only the Mmax result sets the stage's
            ' SpringHasFailed.
            If Not Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB) Then ST.STAT_ConfidenceParameters.SpringHasFailed = True _
                Else ST.STAT_ConfidenceParameters.SpringHasFailed = False
            ST.STAT_ConfidenceParameters.Mmax = MyDB
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Mmin _
                Else countFailed += 1
            Next i
            ' From here on, MyDB and UB are zeroed before every call in this branch.
            UB = 0 : MyDB = 0
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Mmin = UB
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Vmax _
                Else countFailed += 1
            Next i
            UB = 0 : MyDB = 0
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Vmax = MyDB
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Dmax _
                Else countFailed += 1
            Next i
            UB = 0 : MyDB = 0
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Dmax = MyDB
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Dmin _
                Else countFailed += 1
            Next i
            UB = 0 : MyDB = 0
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Dmin = UB
            ' Settlement is summarised under the same pair of flags used when Dvmax was recorded.
            If ST.SETTL_Calc And ST.SETTL_Calculated Then
                countActive = -1
                countFailed = 0
                For i = 0 To tCount
                    If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Dvmax _
                    Else countFailed += 1
                Next i
                UB = 0 : MyDB = 0
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.Dvmax = MyDB
            End If
            ' Unlike the conventional branch, the springs branch has no basal or slope factor
            ' step, so values from an earlier branch remain in those fields.
            If ST.Use_FS_Embed Then
                countActive = -1
                countFailed = 0
                For i = 0 To tCount
                    If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).FSembed _
                    Else countFailed += 1
                Next i
                UB = 0 : MyDB = 0
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSembed = UB
            End If

            If ST.Use_FS_ROT Then
                countActive = -1
                countFailed = 0
                For i = 0 To tCount
                    If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).FSrot _
                    Else countFailed += 1
                Next i
                UB = 0 : MyDB = 0
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSrot = UB
            End If
            If ST.Use_FS_PAS Then
                countActive = -1
                countFailed = 0
                For i = 0 To tCount
                    If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).FSpass _
                    Else countFailed += 1
                Next i
                UB = 0 : MyDB = 0
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSpass = UB
            End If
            ' There is no count check here; the For loop simply does not run when DS.Supports is
            ' empty.
            Try
                supportCount = DS.Supports.Count - 1
                For j = 0 To supportCount
                    If SP(j).IsActive(MyN) Then
                        countActive = -1
                        countFailed = 0
                        For i = 0 To tCount
                            If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Rmax(j) _
                            Else countFailed += 1
                        Next i
                        UB = 0 : MyDB = 0
                        Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                        ' Rmax and Rmin are each collected in their own pass, so the excluded
                        ' count is recomputed per support and per quantity.
                        ST.STAT_ConfidenceParameters.Rmax(j) = MyDB
                        countActive = -1
                        countFailed = 0
                        For i = 0 To tCount
                            If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Rmin(j) _
                            Else countFailed += 1
                        Next i
                        UB = 0 : MyDB = 0
                        Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                        ST.STAT_ConfidenceParameters.Rmin(j) = UB
                    End If
                Next j
            Catch ex As Exception
            End Try
        End If

        ' The FE branch mirrors the springs branch. Here SpringHasFailed holds the value set from
        ' FEM_IsCalculated in CALC_StageStatistics, so samples whose FE stage was not calculated
        ' are dropped.
        If DS.UseFE And ModMain.Enable_FEM Then
            ReDim MyT(tCount)
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Mmax _
                Else countFailed += 1
            Next i
            ' If this branch runs, its Mmax result replaces any earlier SpringHasFailed outcome
            ' for the stage.
            If Not Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB) Then ST.STAT_ConfidenceParameters.SpringHasFailed = True _
                Else ST.STAT_ConfidenceParameters.SpringHasFailed = False
            ST.STAT_ConfidenceParameters.Mmax = MyDB
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Mmin _
                Else countFailed += 1
            Next i
            UB = 0 : MyDB = 0
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Mmin = UB
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Vmax _
                Else countFailed += 1
            Next i
            UB = 0 : MyDB = 0
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Vmax = MyDB
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Dmax _
                Else countFailed += 1
            Next i
            UB = 0 : MyDB = 0
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Dmax = MyDB
            countActive = -1
            countFailed = 0
            For i = 0 To tCount
                If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Dmin _
                Else countFailed += 1
            Next i
            UB = 0 : MyDB = 0
            Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
            ST.STAT_ConfidenceParameters.Dmin = UB
            ' Settlement is included under the same two flags as in the other branches.
            If ST.SETTL_Calc And ST.SETTL_Calculated Then
                countActive = -1
                countFailed = 0
                For i = 0 To tCount
                    If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Dvmax _
                    Else countFailed += 1
                Next i
                UB = 0 : MyDB = 0
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.Dvmax = MyDB
            End If
            ' The factor-of-safety fields take UB here as well, matching the other branches.
            If ST.Use_FS_Embed Then
                countActive = -1
                countFailed = 0
                For i = 0 To tCount
                    If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).FSembed _
                    Else countFailed += 1
                Next i
                UB = 0 : MyDB = 0
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSembed = UB
            End If

            If ST.Use_FS_ROT Then
                countActive = -1
                countFailed = 0
                For i = 0 To tCount
                    If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).FSrot _
                    Else countFailed += 1
                Next i
                UB = 0 : MyDB = 0
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSrot = UB
            End If
            If ST.Use_FS_PAS Then
                countActive = -1
                countFailed = 0
                For i = 0 To tCount
                    If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).FSpass _
                    Else countFailed += 1
                Next i
                UB = 0 : MyDB = 0
                Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                ST.STAT_ConfidenceParameters.FSpass = UB
            End If
            ' An exception anywhere in this support loop ends it without a message and leaves the
            ' remaining supports at their earlier values.
            Try
                supportCount = DS.Supports.Count - 1
                For j = 0 To supportCount
                    If SP(j).IsActive(MyN) Then
                        countActive = -1
                        countFailed = 0
                        For i = 0 To tCount
                            If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Rmax(j) _
                            Else countFailed += 1
                        Next i
                        UB = 0 : MyDB = 0
                        Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                        ST.STAT_ConfidenceParameters.Rmax(j) = MyDB
                        countActive = -1
                        countFailed = 0
                        For i = 0 To tCount
                            If Not ST.STAT(i).SpringHasFailed Then countActive += 1 : ReDim Preserve MyT(countActive) : MyT(countActive) = ST.STAT(i).Rmin(j) _
                            Else countFailed += 1
                        Next i
                        UB = 0 : MyDB = 0
                        Calculate_ConfidenceLevels(MyT, countFailed, MyConf, MyDB, UB)
                        ST.STAT_ConfidenceParameters.Rmin(j) = UB
                    End If
                Next j
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' This should run only after CALC_StageStatistics has filled every sample of every stage. List
    ''' position i is passed as MyN, so stage i tests SP(j).IsActive(i), the same stage index
    ''' CALC_StageStatistics uses.
    ''' </summary>
    Public Sub CALC_ConfidenceLevels(ByRef ST As List(Of Stage), ByRef MyW As WallResults, ByRef SP As List(Of Support),
                                     ByVal MyConf As Double, ByRef DS As DesignSection)

        For i = 0 To ST.Count - 1
            CALC_StageConfidenceLevels(i, ST(i), MyW, SP, MyConf, DS)
        Next

    End Sub

End Module

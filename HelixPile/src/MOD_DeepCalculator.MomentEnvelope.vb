' Builds the stage-by-stage and all-stage envelopes of moment, shear, displacement, pressure and
' hoop stress for one wall, then computes its moment and shear utilisation ratios. It runs in four
' passes over the node-by-stage result matrices in MyW.RES. The first pass collects envelopes and
' per-stage extremes. The next two turn moments and shears into demand/capacity ratios and record
' the worst node and stage on each side. The last pass zeroes all ratios for RT walls of type 14,
' or runs the arching checks for secant and tremie walls. Results are written back into MyW, and
' the overall moment ratio is folded into DS.STRmax.
Option Strict Off
Imports HelixPile.MOD_StringManager
Imports Microsoft.VisualBasic.ControlChars
Imports System.Data.OleDb
Imports Clipper2Lib
Imports Triangulation
Imports HelixPile.MOD_MathNet
Imports MathNet.Numerics.LinearAlgebra
Imports mTriangle = Triangulation.Triangle

Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Fills MyW.RES envelopes and stress-check ratios from the node-by-stage matrices M, VI,
        ''' VJ, P, HoopI, HoopJ, dx, MultL/MultR and VultL/VultR. Stage index iST runs 0..Nst
        ''' inclusive and node index j runs 0..upper bound of the first dimension of M. ST must have
        ''' an entry for every stage index. When OptRecordXML is set, per-node XML explanations are
        ''' also written.
        ''' </summary>
        Public Shared Sub Calculate_Menvelope(ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef OptRecordXML As Boolean,
                                     ByVal OptCrossCheckMomentWithCombined As Boolean,
                                     ByRef ST As List(Of Stage),
                                     ByRef Wsec As Wall,
                                     ByRef MyScratch As ScratchWriter, ByRef Windex As Integer, ByRef P3 As Project3D_Deep)

            ' iz is cleared after the first message box, so caught exceptions show at most one,
            ' and none when IgnoreCalcMessages is set.
            Dim iz As Boolean = True

            Dim j, iST, Nst As Integer
            Dim Lsoil As Integer
            Dim McandL, McandR As Double

            ' Worst left-side moment ratio found so far. Like the other ratio and index locals, it
            ' starts at 0 by VB default, so a node registers only when its ratio is above zero.
            Dim RATL As Double
            Dim RATR As Double
            Dim iRATL As Integer
            Dim iRATR As Integer
            ' Stage and node of the worst left and right moment ratios. They are copied into
            ' i_STRmaxM/iST_STRmaxM once all stages are scanned.
            Dim iST_iRATL As Integer
            Dim iST_iRATR As Integer
            Dim MCapL, MCapR As Double
            ' Worst left and right shear ratios, and (with iVL, iST_VL, VcapVL and the right-side
            ' matches) where they occurred and the capacity there.
            Dim RATVL As Double
            Dim RATVR As Double
            Dim iVL, iVR, iST_VL, iST_VR As Integer
            Dim VcapVL, VcapVR As Double

            'SET MAXIMUMS TO ZERO
            MyW.Nd() 'set Nz
            ' Stages are indexed 0 to Nst inclusive, so every per-stage array below has Nst + 1
            ' slots.
            Nst = DS.GetNumberOfStages

            MyW.RES.iMaxN = 0
            MyW.RES.iMaxP = 0
            MyW.RES.MmaxP = 0.0#
            MyW.RES.MmaxN = 0.0#
            MyW.RES.iST_MMaxN = 0
            MyW.RES.iST_MMaxP = 0
            MyW.RES.McapCritL = 0.0#
            MyW.RES.McapCritR = 0.0#
            MyW.RES.VcapCritL = 0.0#
            MyW.RES.VcapCritR = 0.0#

            MyW.RES.VmaxN = 0.0#
            MyW.RES.VmaxP = 0.0#

            MyW.RES.STRmax = 0.0#
            MyW.RES.STRmaxM = 0.0#
            MyW.RES.STRmaxV = 0.0#

            MyW.RES.iST_STRmax = 0
            MyW.RES.iST_STRmaxM = 0
            MyW.RES.iST_STRmaxV = 0
            MyW.RES.i_STRmax = 0
            MyW.RES.i_STRmaxM = 0
            MyW.RES.i_STRmaxV = 0

            MyW.DXmax = 0.0#
            MyW.DXmin = 0.0#
            MyW.iST_DXmax = 0
            MyW.iST_DXmin = 0

            MyW.RES.Pmin = 0.0#
            MyW.RES.Pmax = 0.0#
            MyW.RES.FICmaxENV = 0.0#
            MyW.RES.FISmaxENV = 0.0#

            ' Lsoil is the last node index of the moment matrix, and it sizes every per-node
            ' envelope.
            Lsoil = MyW.RES.M.GetUpperBound(0)

            ' ReDim without Preserve refills with zeros, so every envelope includes zero. MenvP
            ' can never go below 0 and MenvN never above 0, even if all moments share one sign.
            ReDim MyW.RES.MenvP(0 To Lsoil)
            ReDim MyW.RES.MenvN(0 To Lsoil)

            ReDim MyW.RES.VIenvP(0 To Lsoil)
            ReDim MyW.RES.VJenvP(0 To Lsoil)
            ReDim MyW.RES.VIenvN(0 To Lsoil)
            ReDim MyW.RES.VJenvN(0 To Lsoil)

            ReDim MyW.DXenvP(0 To Lsoil)
            ReDim MyW.DXenvN(0 To Lsoil)

            ' Per-stage extremes also start at zero, so MmaxST and VmaxST end up ≥ 0 and MminST
            ' and VminST ≤ 0.
            ReDim MyW.RES.MmaxST(0 To Nst)
            ReDim MyW.RES.MminST(0 To Nst)
            ReDim MyW.RES.VmaxST(0 To Nst)
            ReDim MyW.RES.VminST(0 To Nst)

            ReDim MyW.RES.PmaxST(0 To Nst)
            ReDim MyW.RES.PminST(0 To Nst)
            ReDim MyW.RES.HoopMin(0 To Nst)
            ReDim MyW.RES.HoopMax(0 To Nst)
            ReDim MyW.RES.HoopMinSigma(0 To Nst)
            ReDim MyW.RES.HoopMaxSigma(0 To Nst)
            ReDim MyW.RES.FICmaxST(0 To Nst)
            ReDim MyW.RES.FISmaxST(0 To Nst)
            ReDim MyW.RES.STRmaxST(0 To Nst)
            ReDim MyW.RES.STRmaxMST(0 To Nst)
            ReDim MyW.RES.STRmaxVST(0 To Nst)

            ReDim MyW.RES.HoopMax(0 To Nst)
            ReDim MyW.RES.HoopMin(0 To Nst)
            ReDim MyW.RES.MmaxST_YY(0 To Nst)
            ReDim MyW.RES.MminST_YY(0 To Nst)
            ReDim MyW.RES.VmaxST_YY(0 To Nst)
            ReDim MyW.RES.VminST_YY(0 To Nst)

            Dim MultL, MultR, MmL, ratmr As Double
            Dim VultL, VultR, VL, VR, RATVm, RATVmR As Double


            'MANUAL MULTIPLE STAGES
            'OK now find all the maximums in the M,VI,VJ Matrix and record the i location
            For iST = 0 To Nst

                'manually skip failed stages
                If DS.STAT_Use Then

                    ' A failed stage jumps straight to NextStage, so its node loop is skipped and
                    ' its per-stage values stay 0. The cumulative Pmax/Pmin update and the scratch
                    ' messages still run for it.
                    If DS.UseSprings = True And DS.Staging(0).S(iST).HasFailed = True Then
                        GoTo NextStage
                    End If

                End If


                ' Both bounds equal Lsoil here, because MenvP was sized from M just above.
                For j = 0 To Math.Min(MyW.RES.M.GetUpperBound(0), MyW.RES.MenvP.GetUpperBound(0))

                    ' Nodes flagged DoNotUseBaseWall for this stage are left out of the moment,
                    ' shear and displacement envelopes. The pressure and hoop block further down
                    ' still includes them.
                    If Not MyW.RES.DoNotUseBaseWall(j, iST) Then

                        Try

                            ' MmaxN is stored with a flipped sign. Once the positive envelope
                            ' reaches, say, 200 at node j, MmaxN becomes -200 with iMaxN = j and
                            ' iST_MMaxN = iST. A later node replaces it only by exceeding 200.
                            MyW.RES.MenvP(j) = Math.Max(MyW.RES.MenvP(j), MyW.RES.M(j, iST))

                            If MyW.RES.MenvP(j) > Math.Abs(MyW.RES.MmaxN) Then
                                MyW.RES.iMaxN = j
                                MyW.RES.MmaxN = -MyW.RES.MenvP(j)
                                MyW.RES.iST_MMaxN = iST
                            End If

                            MyW.RES.MenvN(j) = Math.Min(MyW.RES.MenvN(j), MyW.RES.M(j, iST))

                            ' MmaxP is kept as a positive magnitude of the most negative moment.
                            ' MenvN(j) = -120 against MmaxP = 80 gives MmaxP = 120 and records j
                            ' and iST.
                            If MyW.RES.MenvN(j) < -MyW.RES.MmaxP Then
                                MyW.RES.MmaxP = -MyW.RES.MenvN(j)
                                MyW.RES.iMaxP = j
                                MyW.RES.iST_MMaxP = iST
                            End If

                            'Displacement envelope calculations
                            MyW.DXenvP(j) = Math.Max(MyW.DXenvP(j), MyW.dx(j, iST))
                            MyW.DXenvN(j) = Math.Min(MyW.DXenvN(j), MyW.dx(j, iST))

                            'stage STRUCTURAL MAX moment
                            If MyW.RES.MmaxST(iST) < -MyW.RES.M(j, iST) Then
                                MyW.RES.MmaxST(iST) = -MyW.RES.M(j, iST)
                            End If

                            'stage STRUCTURAL MIN moment
                            If MyW.RES.MminST(iST) > -MyW.RES.M(j, iST) Then
                                MyW.RES.MminST(iST) = -MyW.RES.M(j, iST)
                            End If


                            MyW.RES.VIenvP(j) = Math.Max(MyW.RES.VIenvP(j), MyW.RES.VI(j, iST))
                            MyW.RES.VJenvP(j) = Math.Max(MyW.RES.VJenvP(j), MyW.RES.VJ(j, iST))

                            ' VmaxP is raised only when either end's positive shear envelope at
                            ' this node exceeds it, and then takes the larger of the two. VmaxN
                            ' below does the same downward.
                            If MyW.RES.VmaxP < MyW.RES.VIenvP(j) Or MyW.RES.VmaxP < MyW.RES.VJenvP(j) Then
                                MyW.RES.VmaxP = Math.Max(MyW.RES.VmaxP, MyW.RES.VJenvP(j))
                                MyW.RES.VmaxP = Math.Max(MyW.RES.VmaxP, MyW.RES.VIenvP(j))
                            End If

                            MyW.RES.VIenvN(j) = Math.Min(MyW.RES.VIenvN(j), MyW.RES.VI(j, iST))
                            MyW.RES.VJenvN(j) = Math.Min(MyW.RES.VJenvN(j), MyW.RES.VJ(j, iST))

                            If MyW.RES.VmaxN > MyW.RES.VIenvN(j) Or MyW.RES.VmaxN > MyW.RES.VJenvN(j) Then
                                MyW.RES.VmaxN = Math.Min(MyW.RES.VmaxN, MyW.RES.VJenvN(j))
                                MyW.RES.VmaxN = Math.Min(MyW.RES.VmaxN, MyW.RES.VIenvN(j))
                            End If

                            'stage STRUCTURAL STRUCTURAL MAX shear
                            MyW.RES.VmaxST(iST) = Math.Max(MyW.RES.VI(j, iST), MyW.RES.VmaxST(iST))
                            MyW.RES.VmaxST(iST) = Math.Max(MyW.RES.VJ(j, iST), MyW.RES.VmaxST(iST))

                            'stage STRUCTURAL STRUCTURAL MIN shear
                            MyW.RES.VminST(iST) = Math.Min(MyW.RES.VI(j, iST), MyW.RES.VminST(iST))
                            MyW.RES.VminST(iST) = Math.Min(MyW.RES.VJ(j, iST), MyW.RES.VminST(iST))

                        Catch ex As Exception
                            If Not IgnoreCalcMessages Then
                                If iz Then
                                    MsgBox(ex.ToString, , lstr(5279))
                                    iz = False
                                End If
                            End If
                        End Try

                    End If


                    ' This block runs for every node, including those flagged DoNotUseBaseWall.
                    Try

                        'Displacement envelope calculations
                        If MyW.dx(j, iST) >= MyW.DXmax Then
                            MyW.DXmax = MyW.dx(j, iST)
                            MyW.iST_DXmax = iST
                        End If
                        If MyW.dx(j, iST) <= MyW.DXmin Then
                            MyW.DXmin = MyW.dx(j, iST)
                            MyW.iST_DXmin = iST
                        End If

                        'stage HOOP STRESS MAX PRESSURE
                        MyW.RES.PmaxST(iST) = Math.Max(MyW.RES.P(j, iST), MyW.RES.PmaxST(iST))
                        'stage HOOP STRESS MIN PRESSURE
                        MyW.RES.PminST(iST) = Math.Min(MyW.RES.P(j, iST), MyW.RES.PminST(iST))

                        'stage HOOP STRESS MAX stress
                        MyW.RES.HoopMax(iST) = Math.Max(MyW.RES.HoopI(j, iST), MyW.RES.HoopMax(iST))
                        'stage HOOP STRESS MIN stress
                        MyW.RES.HoopMin(iST) = Math.Min(MyW.RES.HoopI(j, iST), MyW.RES.HoopMin(iST))

                        'stage HOOP STRESS MAX stress
                        MyW.RES.HoopMax(iST) = Math.Max(MyW.RES.HoopJ(j, iST), MyW.RES.HoopMax(iST))
                        'stage HOOP STRESS MIN stress
                        MyW.RES.HoopMin(iST) = Math.Min(MyW.RES.HoopJ(j, iST), MyW.RES.HoopMin(iST))

                        ' Service stresses FIC and FIS count only when they exist and the base
                        ' wall is active in this stage.
                        If MyW.RES.ServiceStressesExistB = True And ST(iST).BaseWallIsActive Then
                            MyW.RES.FICmaxST(iST) = Math.Max(MyW.RES.FICmaxST(iST), MyW.RES.FIC(j, iST))
                            MyW.RES.FISmaxST(iST) = Math.Max(MyW.RES.FISmaxST(iST), MyW.RES.FIS(j, iST))
                        End If

                    Catch ex As Exception
                        If Not IgnoreCalcMessages Then
                            ' On a single-line If, the colon-joined statements all belong to the
                            ' Then part, so iz is cleared only when a message is shown.
                            If iz Then MsgBox(ex.ToString, , lstr(5279)) : iz = False
                        End If
                    End Try


                Next j

NextStage:
                ' Pmax and Pmin are running values across stages, so the scratch lines report the
                ' envelope up to this stage, not the stage's own pressure.
                MyW.RES.Pmax = Math.Max(MyW.RES.Pmax, MyW.RES.PmaxST(iST))
                MyW.RES.Pmin = Math.Min(MyW.RES.Pmin, MyW.RES.PminST(iST))
                If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Stage " & iST & " : Pmax = " & MyW.RES.Pmax)
                If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Stage " & iST & " : Pmin = " & MyW.RES.Pmin)

                ' FIC/FIS envelopes gather only stages with an active base wall and existing
                ' service stresses, the same condition used when filling the per-stage values.
                If MyW.RES.ServiceStressesExistB = True And ST(iST).BaseWallIsActive Then
                    MyW.RES.FICmaxENV = Math.Max(MyW.RES.FICmaxST(iST), MyW.RES.FICmaxENV)
                    MyW.RES.FISmaxENV = Math.Max(MyW.RES.FISmaxST(iST), MyW.RES.FISmaxENV)
                End If

                'MAX STAGE MOMENT
                If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Stage " & iST & " : Mmax = " & MyW.RES.MmaxST(iST))
                If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Stage " & iST & " : Mmin = " & MyW.RES.MminST(iST))

                'stage STRUCTURAL STRUCTURAL MAX shear
                If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Stage " & iST & " : Vmax = " & MyW.RES.VmaxST(iST))

                'stage STRUCTURAL STRUCTURAL MIN shear
                If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Stage " & iST & " : Vmin = " & MyW.RES.VminST(iST) & vbCrLf)

            Next iST
            'END MANUAL MULTIPLE STAGES


            If Not (DS.MyWall(Windex).UseRT_Wall AndAlso DS.Staging(Windex).RT_Wal.Type = 14 AndAlso
            DS.Staging(Windex).RT_Wal.RebarSets Is Nothing) Then


                '==============================================================================================        
                'OK FIND THE stress CHECKS
                '==============================================================================================

                For iST = 0 To Nst
                    ' Stages whose base wall is inactive keep zero moment ratios and do not affect
                    ' RATL or RATR.
                    If ST(iST).BaseWallIsActive Then
                        For j = 0 To MyW.RES.M.GetUpperBound(0)

                            If Not MyW.RES.DoNotUseBaseWall(j, iST) Then

                                'Define M+ and M- for each spring N
                                McandL = Math.Max(MyW.RES.M(j, iST), 0.0#)
                                ' McandL keeps only positive M, and McandR keeps negative M as a
                                ' positive magnitude. M = -150 gives McandL = 0 and McandR = 150,
                                ' so at most one side is non-zero at a node.
                                McandR = Math.Max(-MyW.RES.M(j, iST), 0.0#)

                                MultL = MyW.RES.MultL(j, iST)
                                MultR = MyW.RES.MultR(j, iST)

                                ' MmL is reset for each node, so a node with no positive moment
                                ' contributes a left ratio of 0.
                                MmL = 0.0#


                                'moment stress check
                                If McandL <> 0 Then

                                    ' The ratio is demand over capacity, so McandL = 150 with
                                    ' MultL = 300 gives 0.5. A zero or negative capacity under a
                                    ' non-zero demand is flagged as 100.
                                    If MultL > 0.0# Then
                                        MmL = McandL / MultL

                                        If OptRecordXML Then
                                            MyW.RES.MyXML(j, iST).Add_TwoParameterFraction("Left side moment stress check RAT",
                                                                                       "ML",
                                                                                       Math.Round(McandL, 3) & "" & DS.ProjectInfo.UnitM, "",
                                                                                       Math.Round(MultL, 3) & "" & P3.GeneralInfo.UnitM, "",
                                                                                       Math.Round(MmL, 3), " ")
                                        End If
                                    Else
                                        MmL = 100.0#
                                    End If

                                End If

                                ' The strict > keeps the first node and stage reaching the worst
                                ' ratio. MCapL remembers the capacity used there.
                                If MmL > RATL Then
                                    MCapL = MultL
                                    RATL = MmL
                                    iRATL = j
                                    iST_iRATL = iST
                                End If

                                ' Right-side check mirrors the left. For example, McandR = 90
                                ' against MultR = 60 gives 1.5.
                                ratmr = 0.0#

                                'moment stress check, right
                                If McandR <> 0 Then

                                    If MultR > 0.0# Then
                                        ratmr = McandR / MultR

                                        If OptRecordXML Then
                                            MyW.RES.MyXML(j, iST).Add_TwoParameterFraction("Right side moment stress check RAT",
                                                                                       "MR",
                                                                                       Math.Round(McandR, 3) & "" & DS.ProjectInfo.UnitM, "",
                                                                                       Math.Round(MultR, 3) & "" & P3.GeneralInfo.UnitM, "",
                                                                                       Math.Round(ratmr, 3), " ")
                                        End If
                                    Else
                                        ratmr = 100.0#
                                    End If

                                End If

                                If ratmr > RATR Then
                                    MCapR = MultR
                                    RATR = ratmr
                                    iRATR = j
                                    iST_iRATR = iST
                                End If

                                Try
                                    ' The moment-only ratio per node is the larger of the two
                                    ' sides.
                                    MyW.RES.StressCheckM(j, iST) = Math.Max(Math.Abs(MmL), Math.Abs(ratmr))
                                    ' With cross-checking on, a combined check smaller than the
                                    ' moment-only one is raised to it. The XML then explains the
                                    ' override before StressCheck is changed.
                                    If OptCrossCheckMomentWithCombined AndAlso MyW.RES.StressCheckM(j, iST) > MyW.RES.StressCheck(j, iST) Then
                                        If OptRecordXML Then
                                            MyW.RES.MyXML(j, iST).Add_SimpleEqual("Combined stress check RAT",
                                                                              "MN",
                                                                              Math.Round(MyW.RES.StressCheck(j, iST), 3), "" & " is smaller than moment check alone.")
                                            MyW.RES.MyXML(j, iST).Add_SimpleEqual("Set RAT",
                                                                              "MN",
                                                                              Math.Round(MyW.RES.StressCheckM(j, iST), 3), " ")
                                        End If
                                        MyW.RES.StressCheck(j, iST) = MyW.RES.StressCheckM(j, iST)
                                    End If

                                Catch ex As Exception

                                End Try


                                'okay collect the max stress check
                                Try
                                    ' Per-stage maxima: STRmaxMST holds the moment-only ratio and
                                    ' STRmaxST the combined ratio, after the possible raise above.
                                    MyW.RES.STRmaxMST(iST) = Math.Max(MyW.RES.STRmaxMST(iST), MyW.RES.StressCheckM(j, iST))
                                Catch ex As Exception

                                End Try

                                Try
                                    MyW.RES.STRmaxST(iST) = Math.Max(MyW.RES.STRmaxST(iST), MyW.RES.StressCheck(j, iST))
                                Catch ex As Exception

                                End Try

                                'okay collect the max stress check
                                Try
                                    ' The overall combined maximum records only the stage where it
                                    ' occurred.
                                    If MyW.RES.StressCheck(j, iST) > MyW.RES.STRmax Then
                                        MyW.RES.STRmax = Math.Max(MyW.RES.StressCheck(j, iST), MyW.RES.STRmax)
                                        MyW.RES.iST_STRmax = iST
                                    End If

                                Catch ex As Exception

                                End Try

                            End If
                        Next j
                    End If
                Next iST

            End If


            ' On a tie between sides, the right side's node and stage are reported.
            MyW.RES.STRmaxM = Math.Max(Math.Abs(RATR), Math.Abs(RATL))
            If (Math.Abs(RATR) < Math.Abs(RATL)) Then
                MyW.RES.iST_STRmaxM = iST_iRATL
                MyW.RES.i_STRmaxM = iRATL
            Else
                MyW.RES.iST_STRmaxM = iST_iRATR
                MyW.RES.i_STRmaxM = iRATR
            End If

            ' When no positive ratio was found on a side, the reported capacity falls back to
            ' MultL or MultR from the last node visited in the moment loop. It stays 0 if that
            ' loop never ran.
            If RATR = 0.0# Then MCapR = MultR
            If RATL = 0.0# Then MCapL = MultL
            MyW.RES.McapCritL = MCapL
            MyW.RES.McapCritR = MCapR

            If MyScratch IsNot Nothing Then _
            MyScratch.WriteMSG("        Wall Moment Capacity Left: McritL= " &
                                MyW.RES.McapCritL)
            If MyScratch IsNot Nothing Then _
            MyScratch.WriteMSG("        Wall Moment Capacity Right: McritR= " &
                                MyW.RES.McapCritR)



            ' The shear loop is skipped for every RT wall of type 14, whether or not rebar sets
            ' exist, so RATVL and RATVR stay 0 for such walls.
            If Not (DS.MyWall(Windex).UseRT_Wall AndAlso DS.Staging(Windex).RT_Wal.Type = 14) Then


                For iST = 0 To Nst
                    If ST(iST).BaseWallIsActive Then
                        For j = 0 To MyW.RES.M.GetUpperBound(0)

                            If Not MyW.RES.DoNotUseBaseWall(j, iST) Then

                                'Define V+ and V- for each spring N
                                VL = Math.Min(MyW.RES.VI(j, iST), MyW.RES.VJ(j, iST))
                                ' VL is the more negative of the two end shears, clamped to ≤ 0,
                                ' and VR the more positive, clamped to ≥ 0. VI = -30 and VJ = 20
                                ' give VL = -30 and VR = 20.
                                VR = Math.Max(MyW.RES.VI(j, iST), MyW.RES.VJ(j, iST))

                                VL = Math.Min(0.0#, VL)
                                VR = Math.Max(0.0#, VR)
                                ' If either end shear is NaN, the Min/Max above yields NaN. VL is
                                ' then set to 0, and a NaN VI is also overwritten with 0 in the
                                ' result matrix. The inner If runs only inside the Then part, and
                                ' the next line does the same for VR and VJ.
                                If Double.IsNaN(VL) Then VL = 0.0# : If Double.IsNaN(MyW.RES.VI(j, iST)) Then MyW.RES.VI(j, iST) = 0.0#
                                If Double.IsNaN(VR) Then VR = 0.0# : If Double.IsNaN(MyW.RES.VJ(j, iST)) Then MyW.RES.VJ(j, iST) = 0.0#

                                VultL = MyW.RES.VultL(j, iST)
                                VultR = MyW.RES.VultR(j, iST)

                                RATVm = 0.0#
                                'shear stress check
                                If VL <> 0.0# Then

                                    ' Shear ratio is the absolute demand over capacity, so VL =
                                    ' -40 with VultL = 160 gives 0.25. A zero capacity under
                                    ' non-zero shear is flagged as 100.
                                    If VultL <> 0.0# Then
                                        RATVm = Math.Abs(VL / VultL)
                                    Else
                                        RATVm = 100.0#
                                    End If

                                End If

                                ' As for moments, the strict > keeps the first worst node and
                                ' stage, together with its capacity.
                                If RATVm > RATVL Then
                                    VcapVL = VultL
                                    RATVL = RATVm
                                    iVL = j
                                    iST_VL = iST
                                End If

                                RATVmR = 0.0#
                                'shear stress check
                                If VR <> 0.0# Then

                                    If VultR <> 0.0# Then
                                        RATVmR = Math.Abs(VR / VultR)
                                    Else
                                        RATVmR = 100.0#
                                    End If

                                End If

                                If RATVmR > RATVR Then
                                    VcapVR = VultR
                                    RATVR = RATVmR
                                    iVR = j
                                    iST_VR = iST
                                End If

                                Try
                                    ' The per-node shear ratio is the worse side. If storing it
                                    ' fails, 100 is written in its place.
                                    MyW.RES.StressCheckV(j, iST) = Math.Max(RATVm, RATVmR)
                                Catch ex As Exception
                                    MyW.RES.StressCheckV(j, iST) = 100
                                End Try

                                'okay collect the max stress check
                                Try
                                    MyW.RES.STRmaxVST(iST) = Math.Max(MyW.RES.STRmaxVST(iST), MyW.RES.StressCheckV(j, iST))
                                Catch ex As Exception

                                End Try

                            End If

                        Next j
                    End If
                Next iST

            End If

            ' This branch keys on DS.Staging(Windex).MyWall, whereas the two loops above key on
            ' DS.MyWall(Windex).
            If DS.Staging(Windex).MyWall.UseRT_Wall Then

                Dim MYT = DS.Staging(Windex)

                If MYT.RT_Wal.Type = 14 Then

                    ' For RT walls of type 14, every stress ratio, per node and per stage, is
                    ' zeroed. This includes values already computed by the moment loop when rebar
                    ' sets exist. The node range follows the upper bound of EL.
                    For iST = 0 To Nst
                        For j = 0 To MyW.RES.EL.GetUpperBound(0)
                            MyW.RES.StressCheck(j, iST) = 0.0#
                            MyW.RES.StressCheckM(j, iST) = 0.0#
                            MyW.RES.StressCheckV(j, iST) = 0.0#
                        Next j
                        MyW.RES.STRmaxVST(iST) = 0.0#
                        MyW.RES.STRmaxMST(iST) = 0.0#
                        MyW.RES.STRmaxST(iST) = 0.0#

                    Next iST

                    MyW.RES.STRmax = 0.0#
                    MyW.RES.STRmaxM = 0.0#
                    MyW.RES.STRmaxV = 0.0#


                    ' The stage's own wall result copy is zeroed as well, alongside MyW.
                    DS.Staging(Windex).Wres.RES.STRmaxV = 0.0#

                End If

            Else

                ' Non-RT walls get an arching check by wall type. Secant piles get it only when
                ' unreinforced, and other types get none here.
                Select Case Wsec.WallType
                    Case DeepPile.SecantPile
                        If Not Wsec.UseReinforcement Then
                            Call SecantPile_Wall_CheckArching(Wsec, DS, MyW, MyScratch, P3, Windex)
                        End If

                    Case DeepPile.SoilanoNailedTremie
                        Call SPTC_Wall_CheckArching(Wsec, DS, MyW, MyScratch, P3, Windex)

                End Select


            End If

            ' For 3D results, the per-stage out-of-plane moment and shear extremes are gathered
            ' over nodes 0 to MyW.RES.Nd. Like the other per-stage arrays, they start from zero.
            If MyW.RES.Is3D Then
                For iST = 0 To Nst
                    For j = 0 To MyW.RES.Nd
                        If MyW.RES.MmaxST_YY(iST) < MyW.RES.MYY(j, iST) Then
                            MyW.RES.MmaxST_YY(iST) = MyW.RES.MYY(j, iST)
                        End If
                        If MyW.RES.MminST_YY(iST) > MyW.RES.MYY(j, iST) Then
                            MyW.RES.MminST_YY(iST) = MyW.RES.MYY(j, iST)
                        End If
                        MyW.RES.VmaxST_YY(iST) = Math.Max(MyW.RES.VYI(j, iST), MyW.RES.VmaxST_YY(iST))
                        MyW.RES.VmaxST_YY(iST) = Math.Max(MyW.RES.VYJ(j, iST), MyW.RES.VmaxST_YY(iST))
                        MyW.RES.VminST_YY(iST) = Math.Min(MyW.RES.VYI(j, iST), MyW.RES.VminST_YY(iST))
                        MyW.RES.VminST_YY(iST) = Math.Min(MyW.RES.VYJ(j, iST), MyW.RES.VminST_YY(iST))
                    Next j
                Next iST
            End If

            ' This runs after the type-14 zeroing. That is consistent because, for such walls, the
            ' shear loop was skipped, so both ratios are 0 and STRmaxV stays 0. As with moments, a
            ' tie reports the right side.
            MyW.RES.STRmaxV = Math.Max(Math.Abs(RATVR), Math.Abs(RATVL))
            If (Math.Abs(RATVR) < Math.Abs(RATVL)) Then
                MyW.RES.iST_STRmaxV = iST_VL
                MyW.RES.i_STRmaxV = iVL
            Else
                MyW.RES.iST_STRmaxV = iST_VR
                MyW.RES.i_STRmaxV = iVR
            End If

            ' With no positive shear ratio on a side, the capacity falls back to the last VultL or
            ' VultR read in the shear loop, or 0 if it never ran.
            If RATVR = 0.0# Then VcapVR = VultR
            If RATVL = 0.0# Then VcapVL = VultL
            MyW.RES.VcapCritL = VcapVL
            MyW.RES.VcapCritR = VcapVR

            If MyScratch IsNot Nothing Then _
            MyScratch.WriteMSG("        Wall Shear Capacity Left: VcritL= " &
                                MyW.RES.VcapCritL)
            If MyScratch IsNot Nothing Then _
            MyScratch.WriteMSG("        Wall Shear Capacity Right: VcritR= " &
                                MyW.RES.VcapCritR)

            ' DS.STRmax is not reset here, so it keeps the largest moment ratio across every call
            ' made on this DesignSection. For a type-14 RT wall, STRmaxM was zeroed above and adds
            ' nothing.
            DS.STRmax = Math.Max(DS.STRmax, MyW.RES.STRmaxM)
            If MyScratch IsNot Nothing Then _
                MyScratch.WriteMSG("        Stress Check: STRmax= " & DS.STRmax & vbCrLf)

        End Sub

    End Class


End Module

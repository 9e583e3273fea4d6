' Re-runs the active and passive soil-spring pressure routines on a wall's nodes when a staged
' soil change targets them, using VAR 5 for SoilSpringPressuresKa and VAR 6 for
' SoilSpringPressuresKp. Both procedures first scan the change list and return early if no change
' of their kind exists. They then derive Epsilon from the wall instance's adhesion percentage. For
' each applicable change and each wall node, they test the I-end springs and then the J-end
' springs against the change's soil or layer index at stage MyN. Where a spring matches and the
' stage lies in the change's window, TYPE and ST.DR_Side pick the left and/or right spring, which
' is passed with that node's stage-MyN stress entries from MyW to the pressure routine.
Imports GeometryLibCore.PolygonOps
Imports GeometryLibCore
Imports MathNet.Numerics.LinearAlgebra
Imports System.Security.Cryptography
Imports System.Reflection
Imports TriangleNet.Smoothing
Imports GMap.NET.MapProviders
Imports Microsoft.Office.Interop
Imports MathNet.Numerics.Optimization
Imports Microsoft.Office.Core
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraPrinting.Native
Imports Clipper2Lib
Imports GeometryLibNet
Imports StiffCalc
Imports GMap.NET
Imports System.Text.Json

Partial Module MOD_DeepCalculator

#Region "CALCULATOR SOIL CHANGES - WALL AS ACTION"

    ''' <summary>
    ''' Handles soil changes whose VAR is 6 by calling SoilSpringPressuresKp on the matching springs
    ''' of wall MyW at stage MyN. Windex decides through SoilChangeIsApplicableToWindex which
    ''' changes count for this wall. Epsilon, each change's VAL, PassToSpringReactions, MyI and
    ''' FS_PASS are forwarded to every call in the same argument positions.
    ''' </summary>
    Public Sub MODIFY_WALLsprings_ChangeKp(ByRef Windex As Integer, ByRef MyW As MOD_WallResults.WallResults,
                                            ByRef MyN As Integer, ByRef SL As List(Of MOD_SoilChanges.SOIL_CHANGE),
                                            ByRef ST As MOD_StageClass.Stage, ByRef MyU As Integer,
                                            ByRef MySoils As List(Of Soil), ByRef MyI As MODprojectInfo.ProjectInformation,
                                            ByVal PassToSpringReactions As Boolean, ByRef Winst As MOD_WallResults.WallInstance,
                                            Optional ByVal FS_PASS As Double = 1.0)

        ' An empty change list returns at once, before MyW.Nd() or any spring of the wall is read.
        If SL.Count = 0 Then Exit Sub
        Dim I As Integer
        Dim J, HasEpsChanges As Integer
        Dim PropertyHasChanged As Boolean
        Dim isGranI(), isGranJ() As Boolean
        ReDim isGranI(MyW.Nd()) : ReDim isGranJ(MyW.Nd)
        ' An exception anywhere below, such as a soil index outside MySoils or a node beyond the
        ' stage arrays, is caught and dropped without rethrow, and pressure calls already made
        ' before it stay in effect.
        Try
            Dim Lspr As Integer
            Dim nACT_JT, NACT_IT As Integer

            Lspr = SL.Count - 1
            If Lspr < 0 Then Exit Sub

            Dim Multi1l As Integer = MyW.SpLI(0).IsActive.GetUpperBound(0)

            ''<><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><> DETERMINE IF EPSILON CHANGES HAVE BEEN APPLIED
            Dim isLaterStep As Boolean = False
            ' The pre-scan stops at the first change with VAR 6. For example, VAR values {5, 2}
            ' find none and leave the method, while {5, 6} set the flag at index 1.
            I = 0
            While I <= Lspr
                If SL(I).VAR = 6 Then
                    isLaterStep = True : Exit While
                End If
                I += 1
            End While

            ' Past this exit, Epsilon is the wall instance's adhesionPerSu divided by 100, so 60
            ' gives 0.6, and that one value goes to every call below.
            If Not isLaterStep Then Exit Sub
            '<><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><>
            '' WALL PROPERTIES
            Dim Epsilon As Double = Winst.adhesionPerSu / 100

            Dim FailLeft(MyW.Nd(), Multi1l) As Boolean
            Dim FailRight(MyW.Nd(), Multi1l) As Boolean

            Dim LinearFail(MyW.Nd(), Multi1l) As Boolean
            Dim isMissing(MyW.Nd(), Multi1l) As Boolean

            ''DETERMINE IF PROPERTY IS TO CHANGE
            For I = 0 To MyW.Nd()
                If MySoils(MyW.SpLI(I).SoilIndex(MyN)).SoilType = 1 Then isGranI(I) = True
                If MySoils(MyW.SpLJ(I).SoilIndex(MyN)).SoilType = 1 Then isGranJ(I) = True
            Next I

            ' Changes are taken in list order, so two VAR 6 changes matching the same node and
            ' stage each make their own call, the later one acting after the earlier.
            For I = 0 To Lspr

                If SL(I).VAR = 6 Then
                    If SoilChangeIsApplicableToWindex(Windex, SL(I)) Then
                        For J = 0 To MyW.Nd()
                            If Not SL(I).IsAppliedToLayer Then
                                If SL(I).Soil_Index <> MyW.SpLI(J).SoilIndex(MyN) Then GoTo JT_Side
                            Else
                                If SL(I).nLayer <> MyW.SpLI(J).LayerIndex(MyN) Then GoTo JT_Side
                            End If
                            Dim Val As Double
                            ' The change is live for stages nACT through nFIN inclusive: with nACT
                            ' 2 and nFIN 4, stages 2, 3 and 4 get the call, and stage 5 does not.
                            If MyN >= SL(I).nACT And MyN <= SL(I).nFIN Then
                                Val = SL(I).VAL
                                ' TYPE -1 acts on the side named by DR_Side (-1 left, 1 right, 0
                                ' both), TYPE 1 on the opposite side, and TYPE 0 on both sides.
                                ' Any other TYPE or DR_Side value makes no call.
                                Select Case SL(I).TYPE
                                    Case -1

                                        If ST.DR_Side = -1 Then
                                            ' The left I-end spring is passed with the SvL and
                                            ' SvTL entries for node J at stage MyN. The fixed
                                            ' False and Nothing arguments are the same in every
                                            ' call of this method.
                                            SoilSpringPressuresKp(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)
                                        ElseIf ST.DR_Side = 0 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)
                                            ' The right I-end spring takes SvR and SvTR for the
                                            ' same node and stage. When both sides apply, left
                                            ' runs before right.
                                            SoilSpringPressuresKp(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                        ElseIf ST.DR_Side = 1 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                        End If
                                    ' TYPE 0 ignores DR_Side and always refreshes both sides.
                                    Case 0
                                        ''left
                                        SoilSpringPressuresKp(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)
                                        ''right
                                        SoilSpringPressuresKp(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                    ' TYPE 1 mirrors TYPE -1: DR_Side -1 changes the right spring,
                                    ' and DR_Side 1 changes the left one.
                                    Case 1
                                        If ST.DR_Side = -1 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                        ElseIf ST.DR_Side = 0 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)
                                            SoilSpringPressuresKp(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                        ElseIf ST.DR_Side = 1 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)
                                        End If
                                End Select

                            End If
JT_Side:
                            '''''''''''''''''''''''''''''''''''''
                            '                       JT
                            '''''''''''''''''''''''''''''''''''''
                            If SL(I).IsAppliedToLayer Then
                                ' Continue For advances to the next node J, not the next change,
                                ' when the J-end spring lies in another layer or soil.
                                If Not SL(I).nLayer = MyW.SpLJ(J).LayerIndex(MyN) Then Continue For
                            Else
                                If Not SL(I).Soil_Index = MyW.SpLJ(J).SoilIndex(MyN) Then Continue For
                            End If
                            If MyN >= SL(I).nACT And MyN <= SL(I).nFIN Then
                                Val = SL(I).VAL
                                Select Case SL(I).TYPE
                                    Case -1
                                        ''<><><><><><><><><><><><><><><><><><><><><>
                                        '               DRIVEN SIDE
                                        If ST.DR_Side = -1 Then
                                            ' The J-end left spring SpLJ(J) is passed with the
                                            ' left stress entries of node J at stage MyN.
                                            SoilSpringPressuresKp(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)

                                        ElseIf ST.DR_Side = 0 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)
                                            ' With DR_Side 0 both J-end springs are changed, left
                                            ' first.
                                            SoilSpringPressuresKp(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                        ElseIf ST.DR_Side = 1 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                        End If
                                    Case 0
                                        'left
                                        SoilSpringPressuresKp(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)
                                        SoilSpringPressuresKp(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                    Case 1
                                        If ST.DR_Side = -1 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                        ElseIf ST.DR_Side = 0 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)
                                            SoilSpringPressuresKp(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_PASS)
                                        ElseIf ST.DR_Side = 1 Then
                                            SoilSpringPressuresKp(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_PASS)
                                        End If
                                End Select

                            End If
                        Next J
                    End If
                End If
            Next I
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Active-pressure counterpart of the Kp routine: it reacts to changes with VAR 5 and forwards
    ''' FS_DRIVE to SoilSpringPressuresKa. Its matching, stage-window and side-selection logic
    ''' repeats the Kp routine's line for line, so the two differ only in VAR code, called routine
    ''' and factor name.
    ''' </summary>
    Public Sub MODIFY_WALLsprings_ChangeKa(ByRef Windex As Integer, ByRef MyW As MOD_WallResults.WallResults,
                                            ByRef MyN As Integer, ByRef SL As List(Of MOD_SoilChanges.SOIL_CHANGE),
                                            ByRef ST As MOD_StageClass.Stage, ByRef MyU As Integer,
                                            ByRef MySoils As List(Of Soil), ByRef MyI As MODprojectInfo.ProjectInformation,
                                            ByVal PassToSpringReactions As Boolean, ByRef MyWinst As MOD_WallResults.WallInstance,
                                            Optional ByVal FS_DRIVE As Double = 1.0)

        ' An empty list leaves before any node or spring is read.
        If SL.Count = 0 Then Exit Sub
        Dim I, J, HasEpsChanges As Integer
        Dim PropertyHasChanged As Boolean
        Dim isGranI(), isGranJ() As Boolean
        ReDim isGranI(MyW.Nd()) : ReDim isGranJ(MyW.Nd)
        ' Exceptions are caught and discarded here too, and SoilSpringPressuresKa calls made
        ' before the failure are kept.
        Try
            Dim Lspr As Integer
            Dim nACT_JT, NACT_IT As Integer

            Lspr = SL.Count - 1
            If Lspr < 0 Then Exit Sub

            Dim Multi1l As Integer = MyW.SpLI(0).IsActive.GetUpperBound(0)

            ''<><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><> DETERMINE IF EPSILON CHANGES HAVE BEEN APPLIED
            Dim isLaterStep As Boolean = False
            ' The pre-scan looks for the first VAR 5 change. A list holding only VAR 6 changes
            ' returns here untouched, since those are handled by the Kp routine.
            I = 0
            While I <= Lspr
                If SL(I).VAR = 5 Then
                    isLaterStep = True : Exit While
                End If
                I += 1
            End While

            ' Epsilon is derived as in the Kp routine, adhesionPerSu over 100, for example 25
            ' giving 0.25.
            If Not isLaterStep Then Exit Sub
            '<><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><><>

            '' WALL PROPERTIES
            Dim Epsilon As Double = MyWinst.adhesionPerSu / 100
            Dim FailLeft(MyW.Nd(), Multi1l) As Boolean
            Dim FailRight(MyW.Nd(), Multi1l) As Boolean

            Dim LinearFail(MyW.Nd(), Multi1l) As Boolean
            Dim isMissing(MyW.Nd(), Multi1l) As Boolean

            ''DETERMINE IF PROPERTY IS TO CHANGE
            For I = 0 To MyW.Nd()
                If MySoils(MyW.SpLI(I).SoilIndex(MyN)).SoilType = 1 Then isGranI(I) = True
                If MySoils(MyW.SpLJ(I).SoilIndex(MyN)).SoilType = 1 Then isGranJ(I) = True
            Next I

            ' Each VAR 5 change is applied in list order. Changes for other VAR codes are passed
            ' over without any matching.
            For I = 0 To Lspr
                If SL(I).VAR = 5 Then
                    ' Applicability to wall index Windex gates both ends of every node for this
                    ' change.
                    If SoilChangeIsApplicableToWindex(Windex, SL(I)) Then
                        For J = 0 To MyW.Nd()
                            If Not SL(I).IsAppliedToLayer Then
                                If SL(I).Soil_Index <> MyW.SpLI(J).SoilIndex(MyN) Then GoTo JT_Side
                            Else
                                If SL(I).nLayer <> MyW.SpLI(J).LayerIndex(MyN) Then GoTo JT_Side
                            End If
                            Dim Val As Double
                            ' A change with nACT 0 and nFIN 0 acts only at stage 0. A change whose
                            ' nACT exceeds nFIN never acts.
                            If MyN >= SL(I).nACT And MyN <= SL(I).nFIN Then
                                Val = SL(I).VAL
                                ' The side rule is the same as for Kp: TYPE -1 follows DR_Side,
                                ' TYPE 1 takes the opposite side, TYPE 0 takes both, and other
                                ' values make no call.
                                Select Case SL(I).TYPE
                                    Case -1
                                        If ST.DR_Side = -1 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                        ElseIf ST.DR_Side = 0 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                            ' For DR_Side 0, the right I-end spring is handled
                                            ' with SvR and SvTR after the left one.
                                            SoilSpringPressuresKa(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                        ElseIf ST.DR_Side = 1 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                        End If
                                    ' TYPE 0 changes both I-end springs whatever DR_Side holds.
                                    Case 0
                                        'left
                                        SoilSpringPressuresKa(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                        ''right
                                        SoilSpringPressuresKa(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                    ' TYPE 1 with DR_Side -1 changes the right spring, and with
                                    ' DR_Side 1 the left one.
                                    Case 1
                                        If ST.DR_Side = -1 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                        ElseIf ST.DR_Side = 0 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                            SoilSpringPressuresKa(MyN, MyW.SpRI(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                        ElseIf ST.DR_Side = 1 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpLI(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                        End If
                                End Select
                            End If
' Both paths arrive here: a fall-through after the I-end calls, and the GoTo on an I-end mismatch.
JT_Side:
                            '''''''''''''''''''''''''''''''''''''
                            '                       JT
                            '''''''''''''''''''''''''''''''''''''
                            If SL(I).IsAppliedToLayer Then
                                ' A J-end mismatch moves on to the next node, not the next change.
                                If Not SL(I).nLayer = MyW.SpLJ(J).LayerIndex(MyN) Then Continue For
                            Else
                                If Not SL(I).Soil_Index = MyW.SpLJ(J).SoilIndex(MyN) Then Continue For
                            End If
                            ' Val is set again here because the I-end assignment may have been
                            ' jumped over.
                            If MyN >= SL(I).nACT And MyN <= SL(I).nFIN Then
                                Val = SL(I).VAL
                                Select Case SL(I).TYPE
                                    Case -1
                                        ''<><><><><><><><><><><><><><><><><><><><><>
                                        '               DRIVEN SIDE
                                        If ST.DR_Side = -1 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                        ElseIf ST.DR_Side = 0 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                            SoilSpringPressuresKa(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                        ElseIf ST.DR_Side = 1 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                        End If
                                    ' TYPE 0 calls the left J-end spring, then the right.
                                    Case 0
                                        'left
                                        SoilSpringPressuresKa(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                        SoilSpringPressuresKa(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                              PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                    ' TYPE 1 picks the J-end spring on the side opposite DR_Side,
                                    ' or both when DR_Side is 0.
                                    Case 1
                                        If ST.DR_Side = -1 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                        ElseIf ST.DR_Side = 0 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                            SoilSpringPressuresKa(MyN, MyW.SpRJ(J), MyW.SvR(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTR(J, MyN), MyI, FS_DRIVE)
                                        ElseIf ST.DR_Side = 1 Then
                                            SoilSpringPressuresKa(MyN, MyW.SpLJ(J), MyW.SvL(J, MyN), ST, Epsilon, False, Nothing, Val,
                                                                  PassToSpringReactions, MyW.SvTL(J, MyN), MyI, FS_DRIVE)
                                        End If
                                End Select
                            End If
                        Next J
                    End If
                End If
            Next I
        Catch ex As Exception
        End Try
    End Sub

#End Region
End Module

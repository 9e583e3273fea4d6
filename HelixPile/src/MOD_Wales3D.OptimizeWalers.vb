' Picks and resizes the waler beams of a 3D excavation model from analysis results, and sets up
' the drawing extents for a horizontal stack report along the walers. OptimizeWalers walks the
' segment list and hands each steel waler to the list-level OptimizeWaler once. That method finds
' the most stressed segment sharing the same waler section and sends it to the steel or timber
' sizing routine. The sizing routines use CriticalStage and ReturnCriticalStressPoint to find the
' governing stage and point, then build the load and check parameters from that segment's stored
' results.
Option Strict Off
Option Explicit On
Imports System.Math
Imports MathNet.Numerics.Optimization
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports System.Drawing
Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        ''' <summary>
        ''' Returns the indexes of all segments in positions n1 to n2 whose WS_Index equals
        ''' WALLSEGINDEX. A negative n2 means search to the end of the list, a null list gives
        ''' Nothing, and no match gives an empty list.
        ''' </summary>
        Shared Function ReturnWalerIndexListAtWallSegmentList(ByRef L As List(Of WaleSegment), ByRef WALLSEGINDEX As Integer, Optional n1 As Integer = 0, Optional n2 As Integer = -1) As List(Of Integer)
            If L Is Nothing Then Return Nothing
            Dim myN2 As Integer = L.Count - 1
            If n2 >= 0 Then myN2 = n2
            Dim mylist As New List(Of Integer)
            For i = n1 To myN2
                If L(i).WS_Index = WALLSEGINDEX Then mylist.Add(i)
            Next i
            Return mylist
        End Function
        ''' <summary>
        ''' Same search as the list version, but stops at the first match and returns its index, or
        ''' -1 for a null list or no match.
        ''' </summary>
        Shared Function ReturnWalerIndexListAtWallSegment(ByRef L As List(Of WaleSegment), ByRef WALLSEGINDEX As Integer, Optional n1 As Integer = 0, Optional n2 As Integer = -1) As Integer
            If L Is Nothing Then Return -1
            Dim myN2 As Integer = L.Count - 1
            If n2 >= 0 Then myN2 = n2
            For i = n1 To myN2
                If L(i).WS_Index = WALLSEGINDEX Then Return i
            Next i
            Return -1
        End Function
        Sub OptimizeWalers(ByRef W As List(Of WaleSegment), ByRef WLS As List(Of WaleSection), ByRef MyR As MOD_Redesign.DEEP_Redesign, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Try
                ' An empty list returns here, because N would be -1 and the arrays below could not
                ' be sized.
                If W.Count = 0 Then Exit Sub
                Dim N As Integer = W.Count - 1
                Dim CHK(N) As Boolean
                Dim CHKSameWaler(N, N) As Boolean
                Dim MySameWalerIndexes() As Integer
                Dim UPB As Integer
                Dim JJ As Integer
                ' Records which segments share a waler section with each steel segment (type 0),
                ' as returned by ReturnSameWalerIndexes.
                For i = 0 To N
                    MySameWalerIndexes = Nothing
                    If W(i).WalerSectionType = 0 Then
                        W(i).ReturnSameWalerIndexes(W(i).WL_Index, W, MySameWalerIndexes, 0)
                        UPB = MySameWalerIndexes.GetUpperBound(0)
                        For k = 0 To UPB
                            JJ = MySameWalerIndexes(k)
                            CHKSameWaler(i, JJ) = True
                        Next k
                    End If
                Next i
                For i = 0 To N
                    For j = 0 To N
                        ' CHK marks segments already covered, so each shared waler section is
                        ' sized only once, through the first unchecked segment that uses it.
                        If Not CHK(j) Then
                            If W(j).WalerSectionType = 0 Then
                                W(j).OptimizeWaler(W, WLS, j, MyR, DS, P3)
                                CHK(j) = True
                                ' After sizing, every segment on the same waler is marked done, so
                                ' its section is not sized again from another of its segments.
                                W(j).ReturnSameWalerIndexes(W(j).WL_Index, W, MySameWalerIndexes, 0)
                                UPB = MySameWalerIndexes.GetUpperBound(0)
                                For k = 0 To UPB
                                    CHK(MySameWalerIndexes(k)) = True
                                Next k
                            End If
                        End If
                    Next j
                Next i
            Catch ex As Exception
                ' Any error in the whole pass is reported in a message box with the program name,
                ' and the remaining walers are not processed.
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ":  Error in optimization")
            End Try
        End Sub

        ''' <summary>
        ''' Sizes the section of the waler that segment MyIndex belongs to, using the most stressed
        ''' segment on that waler as the governing case. Returns False when no segments share the
        ''' waler, or when the section type is not steel.
        ''' </summary>
        Function OptimizeWaler(ByRef W As List(Of WaleSegment), ByRef WLS As List(Of WaleSection), ByRef MyIndex As Integer, ByRef MyR As MOD_Redesign.DEEP_Redesign, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Boolean
            If W(MyIndex).WalerSectionType <> 1 Then
                Dim WS_Index As Integer
                Dim MyJ As Integer = W(MyIndex).WL_Index
                Dim MyIndexes() As Integer
                ' Collects the indexes of all segments that share waler WL_Index and have this
                ' segment's section type.
                Call W(MyIndex).ReturnSameWalerIndexes(MyJ, W, MyIndexes, W(MyIndex).WalerSectionType)
                If MyIndexes Is Nothing Then Return False
                Dim UPB As Integer = MyIndexes.GetUpperBound(0)
                Dim MyStress(UPB) As Double
                Dim MaxStress As Double
                Dim MyIWstress As Integer
                ' MaxStress starts at 0 and only a strictly larger value replaces it, so the first
                ' index is kept when no ratio is positive. For example, ratios 0.6, 0.9 and 0.8
                ' select the second segment.
                MyIWstress = MyIndexes(0)
                For i = 0 To UPB
                    MyStress(i) = W(MyIndexes(i)).MyWaler.StressCheckMax
                    If MyStress(i) > MaxStress Then
                        MyIWstress = MyIndexes(i)
                        MaxStress = MyStress(i)
                    End If
                Next i
                Select Case W(MyIndex).WalerSectionType
                    Case 0
                        Dim MySteelCodeIndex As Integer
                        ' The steel code always comes from the first design section of the
                        ' project, not from DS.
                        MySteelCodeIndex = P3.DesignSections(0).SteelCodeIndex
                        ' Hands the governing segment and its shared WaleSection to the steel
                        ' sizing routine, together with the redesign depth and thickness limits
                        ' from MyR. Changes made to the WaleSection's beam therefore affect every
                        ' segment that uses it.
                        Return W(MyIWstress).OptimizeWaler(MyIWstress, WLS(MyJ), MySteelCodeIndex, MyR.STR_KeepSame, MyR.STR_KeepSame, MyR.STR_Dplus, MyR.STR_Dminus, MyR.STR_DPmin, MyR.STR_DPmax, MyR.STR_DPs, MyR.STR_Tpmax, MyR.STR_Tpmin, MyR.STR_TP_DT, DS, P3)
                    Case 1
                        WS_Index = W(MyIWstress).OptimizeWalerTimber(MyIWstress, P3.TimberWalerSections(W(MyIWstress).WL_Index), DS.TimberCodeIndex, DS, P3)
                        ' The timber routine returns a section index, and a negative value means
                        ' no section was found. On success the new index is written into segments
                        ' 0 to UPB of W.
                        If WS_Index >= 0 Then
                            OptimizeWaler = True
                            For J = 0 To UPB
                                W(J).WL_Index = WS_Index
                            Next J
                        End If
                End Select
            End If
        End Function

        ''' <summary>
        ''' Sizes a steel waler beam for this segment's governing stage and stress point. Settings
        ''' go into a Beam_Check, factored forces go into a BeamLoad, and both are passed to
        ''' Optimize_Steel_Beam, which works on WLS.BM and whose Boolean result is returned.
        ''' </summary>
        Function OptimizeWaler(ByRef MyIndex As Integer, ByRef WLS As WaleSection, ByRef STLcodeIndex As Integer, ByVal keepSameDepth As Boolean, ByVal KeepWithinLimits As Boolean, ByRef Dplus As Double,
                               ByRef Dminus As Double, ByRef Dmin As Double, ByRef Dmax As Double, ByRef DR As Double, ByRef Tmin As Double, ByRef Tmax As Double, ByRef DT As Double, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Boolean
            Dim MyIBS As Integer = CriticalStage()
            Dim FS_Str As Double = GetFS_Structural(MyIBS, DS)
            ' Service-level steel codes skip the structural safety factor.
            If SteelCodes(DS.MySteelCode).IsService Then FS_Str = 1
            Dim myIbrac As Integer = -1
            Dim IndexFromTop() As Integer
            Dim IndexFromBottom() As Integer
            Dim MyWeight() As Double
            Dim MyNumps() As Integer
            Dim MyUnbracedLength() As Double, Lx() As Double
            Dim MyIndexes() As Integer
            Dim MyLy() As Double
            Dim MyMms() As Double
            ' Fills the unbraced lengths, span lengths and weak-axis moments per point that are
            ' read below at the critical point.
            GenerateUnbracedLengthsAndIndexes(MyWeight, MyNumps, IndexFromTop, IndexFromBottom, MyIndexes, myIbrac, MyIBS, MyIndex, MyUnbracedLength, Lx, P3, True, MyLy, MyMms)
            Dim BC As New Beam_Check()
            With BC
                .Kx = 1
                .Ky = 1
                .CmX = 1
                .CmY = 1
                .Cb = 1
                .AnA = 0
                .AnB = 0
                .Cb = 1
                .CmX = 1
                .CmY = 1
                .Kx = 1
                .Ky = 1
                ' Effective-length and moment factors stay at 1. The second angle is measured from
                ' the waler angle Beta, so Beta = 30 gives 60 degrees.
                .UseAngleA = True
                .AnB = 90 - WLS.Beta
                .IncludeWeight = True
            End With
            Dim sizeStd As Integer = P3.DesignSections(0).SizeStandard
            Dim nb As Double = 1
            ' With multiple beams each beam takes an equal share of the force. For example, nBeams
            ' = 3 gives nb = 1/3.
            If WLS.UseMultipleBeams Then
                nb = WLS.nBeams
                nb = 1 / nb
            End If
            ' Stiffness and yield come from the waler's steel material, and yield is the first
            ' entry of Ft.
            WLS.BM.E = P3.Steel(WLS.SteelMatIndex).E
            WLS.BM.Fy = P3.Steel(WLS.SteelMatIndex).Ft(0)
            Dim MyLoad As New BeamLoad()
            Dim SteelBeamDesignOutputFile As String
            Dim MyMws As Double = 1
            Dim MyPointIndex As Integer = ReturnCriticalStressPoint(MyIBS)
            ' Both unbraced-length fields take the unbraced length, and both span fields take Lx
            ' at the critical point.
            BC.Lb = MyUnbracedLength(MyPointIndex)
            BC.Lx = Lx(MyPointIndex)
            BC.Ly = MyUnbracedLength(MyPointIndex)
            BC.Ltotal = Lx(MyPointIndex)
            ' Uses the larger end moment in absolute value. For example, MI = -120, MJ = 80, two
            ' beams and FS 1.5 give 120 × 0.5 × 1.5 = 90. Axial force is found the same way.
            MyLoad.Mx = Max(Abs(MyWaler.RES(MyIBS).MI(MyPointIndex)), Abs(MyWaler.RES(MyIBS).MJ(MyPointIndex))) * nb * FS_Str
            MyLoad.P = Max(Abs(MyWaler.RES(MyIBS).PI(MyPointIndex)), Abs(MyWaler.RES(MyIBS).PJ(MyPointIndex))) * nb * FS_Str
            ' The weak-axis moment is taken as stored, without the beam share or the safety
            ' factor.
            MyLoad.Myy = MyMms(MyPointIndex)
            Dim MyMsg As String
            ' Progress text that names the segment and its elevation Z, rounded to 3 decimals, in
            ' project length units.
            MyMsg = "Optimize waler beam " & Name & " at El. " & Round(Z, 3) & P3.GeneralInfo.UnitL
            Return MOD_SteelBeams.Optimize_Steel_Beam(WLS.BM, MyLoad, BC, SteelBeamDesignOutputFile, SteelCodes(STLcodeIndex), keepSameDepth, KeepWithinLimits, Dplus, Dminus, P3.GeneralInfo.UnitSystem, P3.GeneralInfo, sizeStd, WLS.SteelMatIndex, MyMws, MyIndex, MyMsg, P3.Steel, Nothing, -1, False)
        End Function
        ''' <summary>
        ''' Timber version of the steel sizing routine. It builds the same check and load, but
        ''' always uses a single beam, an angle of 90 and the timber code's service flag. It returns
        ''' the index chosen by TimberPileSTRdesign.Optimize from the project's timber waler
        ''' sections.
        ''' </summary>
        Function OptimizeWalerTimber(ByRef MyIndex As Integer, ByRef WLS As MOD_TimberSections.TimberSection, ByRef TimbCodeIndex As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Integer
            Dim MyIBS As Integer = CriticalStage()
            Dim FS_Str As Double = GetFS_Structural(MyIBS, DS)
            If TimberCodes(TimbCodeIndex).IsService Then FS_Str = 1
            Dim myIbrac As Integer = -1
            Dim IndexFromTop() As Integer
            Dim IndexFromBottom() As Integer
            Dim MyWeight() As Double
            Dim MyNumps() As Integer
            Dim MyUnbracedLength() As Double, Lx() As Double
            Dim MyIndexes() As Integer
            Dim MyLy() As Double
            Dim MyMms() As Double
            GenerateUnbracedLengthsAndIndexes(MyWeight, MyNumps, IndexFromTop, IndexFromBottom, MyIndexes, myIbrac, MyIBS, MyIndex, MyUnbracedLength, Lx, P3, True, MyLy, MyMms)
            Dim BC As New Beam_Check()
            With BC
                .Kx = 1
                .Ky = 1
                .CmX = 1
                .CmY = 1
                .Cb = 1
                .AnA = 0
                .AnB = 0
                .Cb = 1
                .CmX = 1
                .CmY = 1
                .Kx = 1
                .Ky = 1
                .UseAngleA = True
                ' Timber walers use a fixed angle of 90 instead of one derived from Beta.
                .AnB = 90
                .IncludeWeight = True
            End With
            Dim sizeStd As Integer = P3.DesignSections(0).SizeStandard
            Dim nb As Double = 1
            Dim MyPointIndex As Integer = ReturnCriticalStressPoint(MyIBS)
            BC.Lb = MyUnbracedLength(MyPointIndex)
            BC.Lx = Lx(MyPointIndex)
            BC.Ly = MyUnbracedLength(MyPointIndex)
            BC.Ltotal = Lx(MyPointIndex)
            Dim MyLoad As New BeamLoad()
            MyLoad.Mx = Max(Abs(MyWaler.RES(MyIBS).MI(MyPointIndex)), Abs(MyWaler.RES(MyIBS).MJ(MyPointIndex))) * nb * FS_Str
            MyLoad.P = Max(Abs(MyWaler.RES(MyIBS).PI(MyPointIndex)), Abs(MyWaler.RES(MyIBS).PJ(MyPointIndex))) * nb * FS_Str
            MyLoad.Myy = MyMms(MyPointIndex)
            Dim MyMsg As String
            MyMsg = "Optimize timber waler beam " & Name & " at El. " & Round(Z, 3) & P3.GeneralInfo.UnitL
            Dim optMypile As New MOD_TimberDesign.TimberPileSTRdesign
            ' The result is an index into P3.TimberWalerSections, and the list-level OptimizeWaler
            ' treats a negative value as failure.
            Return optMypile.Optimize(P3.TimberWalerSections, WLS, MyLoad, BC, P3.GeneralInfo, TimberCodes(TimbCodeIndex), FS_Str, "Timber strut optimization from existing sections", True, False, True, P3.Timber)
        End Function

        ''' <summary>
        ''' Returns the stage whose maximum stress ratio is largest. The loop runs over the bounds
        ''' of IsActive, and stage 0 is returned when no ratio is above zero.
        ''' </summary>
        Function CriticalStage() As Integer
            Dim outRes As Integer
            Dim FR As Double
            For i = 0 To IsActive.GetUpperBound(0)
                If MyWaler.RES(i).StressCheckMax > FR Then
                    FR = MyWaler.RES(i).StressCheckMax
                    outRes = i
                End If
            Next i
            Return outRes
        End Function
        ''' <summary>
        ''' Returns the point in stage MyN with the largest stress ratio, or 0 when none is
        ''' positive. Ties keep the earlier point.
        ''' </summary>
        Function ReturnCriticalStressPoint(ByRef MyN As Integer) As Integer
            Dim outRes As Integer
            Dim FR As Double

            For i = 0 To MyWaler.RES(MyN).StressCheck.GetUpperBound(0)
                If MyWaler.RES(MyN).StressCheck(i) > FR Then
                    FR = MyWaler.RES(MyN).StressCheck(i)
                    outRes = i
                End If
            Next i
            Return outRes
        End Function
        ''' <summary>
        ''' Works out the world window and a single scale for the stack report, then calls the full
        ''' overload that does the drawing.
        ''' </summary>
        Sub DrawHorizontalStackReport(ByRef g As Graphics, ByRef MyN As Integer, ByRef WSG As List(Of WaleSection), ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double,
                                      ByRef OptDrawBlackWhite As Boolean, ByRef MyDrawResults() As Boolean, ByRef MyIndex As Integer, ByRef HWSG As List(Of MOD_HydraulicWales.HydraulicWale),
                                      ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim gt As New GraphSetting()
            Dim scOK As Double
            Dim TotalL As Double
            ' Total waler length along the perimeter sets the horizontal extent of the plot.
            TotalL = ReturnLength(NN, NV, WP, P3.WaleSegments, True)
            Dim MyProj As New ProjectInformation
            MyProj.UnitSystem = P3.GeneralInfo.UnitSystem
            Dim YbottomMin As Double = -15
            Dim YtopMin As Double = -15
            ' Bottom and plot-band heights are -15 by default and -4 for unit systems above 1.
            If MyProj.UnitSystem > 1 Then YbottomMin = -4 : YtopMin = -4
            Dim Ymin As Double = YbottomMin
            Dim Xmax As Double
            Dim TMPNumberDrawn As Integer 'number of different plots
            ' Counts the selected result plots, using flags 3, 8, 9, 28 and 10. Each plot adds one
            ' band of height |YtopMin| above the bottom band.
            If MyDrawResults(3) Then TMPNumberDrawn += 1
            If MyDrawResults(8) Then TMPNumberDrawn += 1
            If MyDrawResults(9) Then TMPNumberDrawn += 1
            If MyDrawResults(28) Then TMPNumberDrawn += 1
            If MyDrawResults(10) Then TMPNumberDrawn += 1


            Xmax = Abs(YbottomMin) + TMPNumberDrawn * Abs(YtopMin)

            ' Horizontal margins are half of |Ymin|. For example, Ymin = -15 gives Left =
            ' -Round(7.5) = -8, because Round rounds to even.
            MyProj.Left = -Round(Abs(Ymin / 2), 0)
            MyProj.Right = Round(TotalL + Abs(Ymin / 2), 0)
            MyProj.Top = Round(Xmax + Abs(Ymin / 2), 0)
            MyProj.Bottom = Ymin








            ' One scale fits the full width. The top is then set from the pixel height, so x and y
            ' share the same units per pixel.
            scOK = MyWidth / (MyProj.Right - MyProj.Left)
            MyProj.Top = MyProj.Bottom + MyHeight / scOK
            Call ResetProjectInfo(MyProj, P3.GeneralInfo.UnitSystem)
            ' Right and Top are set again after ResetProjectInfo, so the window matches the pixel
            ' size exactly.
            MyProj.Right = MyProj.Left + MyWidth / scOK
            MyProj.Top = MyProj.Bottom + MyHeight / scOK
            With gt
                .Xmin = MyProj.Left
                .Xmax = MyProj.Right
                .Ymax = MyProj.Top
                .Ymin = MyProj.Bottom
                .ScaleX = scOK
                .ScaleY = scOK
                .SameScales = True
            End With
            Dim myd As Double = 90
            Dim sc As Double = gt.ScaleX
            ' Drawing conversion factor, scaled from project units to pixels with the same scale,
            ' passed to the drawing overload with a 90 setting.
            Dim conv As Double = P3.GeneralInfo.ConvDX * sc
            Call DrawHorizontalStackReport(g, MyN, WSG, gt, MyProj, MyHeight, MyWidth, Xo, Yo, sc, conv, OptDrawBlackWhite, MyDrawResults, myd, 0, False, MyIndex, HWSG, NN, NV, WP, P3)
        End Sub
    End Class

End Module

' Runs the automatic required-wall redesign for a design section's left and then right wall,
' derives 3D-to-2D arching ratios for a stage's active pressures, rebuilds hydraulic wale segment
' lists, and lays out node elevations for footing side walls. PerformAutoDesignLEM copies each
' wall section into a working Wall, passes it to Redesign_Wall_WithSupports, and copies it into
' DS.ReqWall only when DS.ReqWall_IsDetermined reports success. Set3D_AnalysisRatios fills
' RATACT_3D2D either from the active pressure calculator or from a slurry-trench wedge analysis.
' SetSideWallResultsForFooting generates side walls and hands each result set to
' SetUpSideWallElevations, which spaces nodes evenly and then snaps them to excavation and
' soil-layer elevations.
Option Strict Off
Option Explicit On
Partial Module MOD_DeepCalculator
  
    ''' <summary>
    ''' Wall index 0 (left) is handled before index 1 (right). Progress text goes to TXT_Up, log
    ''' text to TXT_Msg, the same text to MyScratch when present, and most handlers also show a
    ''' message box unless IgnoreCalcMessages is set.
    ''' </summary>
    Public Sub PerformAutoDesignLEM(ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByRef DEEP_REDtemp As DEEP_Redesign, ByRef CurrentSoilCodeIndex1 As Integer, ByRef TXT_Msg As TextBox, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim MyW As Wall
        Dim Calc_Message As String

        If DS.Auto_Redesign_Wall Then
            ' MyW is the working wall given to the redesign. DS.ReqWall(0) is overwritten only
            ' after a successful redesign, so a failed one leaves the earlier required wall in
            ' place. This copy is outside any Try, so an exception here leaves the method.
            CopyWallSection(DS.GetWallSection(0, P3), MyW, True, True, True)

            Try
                ' If the redesign throws, the assignment never happens and ReqWall_IsDetermined(0)
                ' keeps its previous value, because the exception is swallowed.
                DS.ReqWall_IsDetermined(0) = Redesign_Wall_WithSupports(DS.Staging(0).MyWall, DS.Staging(0).S, DS.Supports, DEEP_REDtemp, DS.ProjectInfo, 0, DS, CurrentSoilCodeIndex1, DS.Staging(0).Wres, MyW, P3, -1)
            Catch ex As Exception

            End Try
            Try
                If DS.ReqWall_IsDetermined(0) Then
                    CopyWallSection(MyW, DS.ReqWall(0), True, True, True)
                Else
                    ' On failure, the progress box gets a warning and the log and scratch get a
                    ' second message.
                    Calc_Message = "Warning: Minimum structural required wall properties can not be determined." & vbCrLf
                    Update_TXTbox(TXT_Up, Calc_Message)
                    Calc_Message = "DeepEX failed to find required embedment within project coordinates" + vbCrLf
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                    Update_TXTbox(TXT_Msg, Calc_Message)
                End If

            Catch ex As Exception
                Calc_Message = lstr(5273) & vbCrLf
                Update_TXTbox(TXT_Msg, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                ' The full exception text is shown as the body, with the localized message as the
                ' box title.
                If Not DeepCalculatorSimple.IgnoreCalcMessages Then MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, Calc_Message)
            End Try
        ElseIf Not DS.Auto_Redesign_Wall Then
            ' This branch writes its progress text to the shared ModMain.Calc_Message rather than
            ' the local Calc_Message.
            ModMain.Calc_Message = "Determining Minimum Required Wall Properties according to used standards for left wall." & vbCrLf
            Update_TXTbox(TXT_Up, ModMain.Calc_Message)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ModMain.Calc_Message)
            Try
                Try
                    CopyWallSection(DS.GetWallSection(0, P3), MyW, True, True, True)
                Catch ex As Exception
                    Calc_Message = lstr(5273) & vbCrLf
                    Update_TXTbox(TXT_Msg, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                    If Not DeepCalculatorSimple.IgnoreCalcMessages Then MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, Calc_Message)
                    ' If the left section cannot be copied, the left redesign is skipped and the
                    ' right wall is still attempted.
                    GoTo RightWallDesign
                End Try

                DS.ReqWall_IsDetermined(0) = Redesign_Wall_WithSupports(DS.Staging(0).MyWall, DS.Staging(0).S, DS.Supports, DEEP_REDtemp, DS.ProjectInfo, 0, DS, CurrentSoilCodeIndex1, DS.Staging(0).Wres, MyW, P3, -1)
            Catch ex As Exception
            End Try
            ' Both the inner and the outer handler report the same message. The outer one catches
            ' anything thrown while the inner handler is reporting.
            Try
                Try
                    If DS.ReqWall_IsDetermined(0) Then
                        CopyWallSection(MyW, DS.ReqWall(0), True, True, True)

                    Else
                        Calc_Message = "Minimum structural required wall properties can not be determined for left wall." & vbCrLf
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Calc_Message)
                        Update_TXTbox(TXT_Msg, Calc_Message)
                    End If
                Catch ex As Exception
                    Calc_Message = lstr(5310) & vbCrLf
                    Update_TXTbox(TXT_Msg, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                    If Not DeepCalculatorSimple.IgnoreCalcMessages Then MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, Calc_Message)
                End Try
            Catch ex As Exception
                Calc_Message = lstr(5310) & vbCrLf
                Update_TXTbox(TXT_Msg, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                If Not DeepCalculatorSimple.IgnoreCalcMessages Then MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, Calc_Message)
            End Try
        End If
RightWallDesign:
        ' And evaluates both operands, so GetNumberOfWalls runs even when UseRightWall is False.
        ' The right wall is designed only when both conditions hold.
        If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
            If DS.Auto_Redesign_Wall Then
                ModMain.Calc_Message = "Auto redesign is performed for right wall" & vbCrLf
                Update_TXTbox(TXT_Up, ModMain.Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & ModMain.Calc_Message)
                ' Unlike the left non-auto path, this copy is not inside a Try, so a failure here
                ' ends the method with an exception.
                CopyWallSection(DS.GetWallSection(1, P3), MyW, True, True, True)
                Try
                    DS.ReqWall_IsDetermined(1) = Redesign_Wall_WithSupports(DS.Staging(1).MyWall, DS.Staging(1).S, DS.Supports, DEEP_REDtemp, DS.ProjectInfo, 1, DS, CurrentSoilCodeIndex1, DS.Staging(1).Wres, MyW, P3, -1)
                Catch ex As Exception

                End Try
                Try
                    If DS.ReqWall_IsDetermined(1) Then
                        CopyWallSection(MyW, DS.ReqWall(1), True, True, True)

                    Else
                        Calc_Message = "Minimum structural required wall properties can not be determined for right wall." & vbCrLf
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                        Update_TXTbox(TXT_Msg, Calc_Message)
                    End If
                Catch ex As Exception
                    Calc_Message = lstr(5274) & vbCrLf
                    Update_TXTbox(TXT_Msg, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                    If Not DeepCalculatorSimple.IgnoreCalcMessages Then MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, Calc_Message)
                End Try
            ElseIf Not DS.Auto_Redesign_Wall Then
                Try
                    Try
                        CopyWallSection(DS.GetWallSection(1, P3), MyW, True, True, True)
                    Catch ex As Exception
                        Calc_Message = lstr(5274) & vbCrLf
                        Update_TXTbox(TXT_Msg, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                        If Not DeepCalculatorSimple.IgnoreCalcMessages Then MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, Calc_Message)
                        ' Failing to copy the right section ends the method, since no work remains
                        ' after the right wall.
                        Exit Sub
                    End Try
                    Dim index As Integer = DS.Supports.Count - 1
                    DS.ReqWall_IsDetermined(1) = Redesign_Wall_WithSupports(DS.Staging(1).MyWall, DS.Staging(1).S, DS.Supports, DEEP_REDtemp, DS.ProjectInfo, 1, DS, CurrentSoilCodeIndex1, DS.Staging(1).Wres, MyW, P3, -1)
                Catch ex As Exception
                End Try
                Try
                    Try
                        If DS.ReqWall_IsDetermined(1) Then
                            CopyWallSection(MyW, DS.ReqWall(1), True, True, True)
                        Else
                            Calc_Message = "Minimum structural required Right wall properties can not be determined for right wall." & vbCrLf
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                            Update_TXTbox(TXT_Msg, Calc_Message)
                        End If
                    Catch ex As Exception
                        Calc_Message = lstr(5274) & vbCrLf
                        Update_TXTbox(TXT_Msg, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                        ' These right-wall handlers show the message box whatever
                        ' IgnoreCalcMessages is set to.
                        MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, Calc_Message)
                    End Try
                Catch ex As Exception
                    Calc_Message = lstr(5274) & vbCrLf
                    Update_TXTbox(TXT_Msg, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                    MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, Calc_Message)
                End Try

            End If
        End If
    End Sub


    ''' <summary>
    ''' RATACT_3D2D.IsCalculated is cleared first. Nothing more happens unless the stage uses 3D,
    ''' the section's ShapeType is not 2, and the pressure method is neither ClassicSimple nor one
    ''' of the two file-driven methods. This method sets IsCalculated True itself only on the
    ''' uncalculated non-auto-passive path and on the simple-wedge path.
    ''' </summary>
    Public Sub Set3D_AnalysisRatios(ByRef MyN As Integer, ByRef MyST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByRef tempACT3D As ActivePassivePressureCalculator, ByRef DR_Side As Integer, ByRef OptShowFRMB As Boolean, ByRef MyB As Boring, ByRef RATACT_3D2D As Ratios2D3Darching, ByRef MyFRM As FormMainNew, ByRef TXT_Up As Object, ByRef DS_Index As Integer, ByRef Windex As Integer, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)
        RATACT_3D2D.IsCalculated = False
        If MyST.Drive_Use3D = True And DS.ShapeType <> 2 Then
            If Not (MyST.Drive_PressureMethod = PressureMethod.ClassicSimple) AndAlso MyST.Drive_PressureMethod <> PressureMethod.ConstantFromFile AndAlso MyST.Drive_PressureMethod <> PressureMethod.MyStrataFromFile Then


                ' With adaptive elastoplastic wall phasing and the Wall apparent method, no ratios
                ' are computed and IsCalculated stays False.
                If MyST.Drive_PressureMethod = PressureMethod.AdaptiveElastoplasticWallPhasing AndAlso MyST.Drive_AdaptiveApparent_PressureMethod = AdaptiveApparentMethod.Wall Then
                Else
                    If MyST.Drive_3DUseSimpleWedge = False Then
                        ' tempACT3D is loaded from the stage's active calculator before arching
                        ' ratios are derived from it.
                        MyST.ActiveCFS.CopyTo(tempACT3D)
                        If MyST.ActiveCFS.IsCalculated Then
                            tempACT3D.DetermineArchingRatios(MyN, MyW, DR_Side, MyST, DS, MyB, MySoils, TXT_Up, MyFRM, True, True, MyST.EQ_Use, MyST.ActiveCFS.IsCalculated, RATACT_3D2D, MyScratch, OptRecordScratch, P3, Windex)
                        Else
                            Dim AutoCalculatePassive As Boolean = False
                            ' For pressure methods with numeric values 0, 8 or 9, active thrusts
                            ' are recomputed on the stage calculator instead of ratios being
                            ' derived, and RATACT_3D2D is left uncalculated.
                            If MyST.Drive_PressureMethod = 0 Then
                                AutoCalculatePassive = True
                            End If
                            If MyST.Drive_PressureMethod = 8 Then
                                AutoCalculatePassive = True
                            End If
                            If MyST.Drive_PressureMethod = 9 Then
                                AutoCalculatePassive = True
                            End If
                            If AutoCalculatePassive = True Then
                                MyST.ActiveCFS.Is3D = MyST.Drive_Use3D
                                If Not DS.ShapeType <> 2 Then
                                    MyST.ActiveCFS.Is3D = False
                                End If
                                ' For ShapeType 1, the 3D width is set to the section's excavation
                                ' length.
                                If Not DS.ShapeType <> 1 Then
                                    MyST.ActiveCFS.Width3D = DS.ExcavationLength
                                End If
                                MyST.ActiveCFS.AnalyzeWallThrustsActive(MyN, MyW, DR_Side, MyST, DS, P3.Borings(DS.BoringIndex), MySoils, TXT_Up, MyFRM, True, OptShowFRMB, MyST.EQ_Use, True, MyScratch, OptRecordScratch, P3, Windex)
                            Else
                                tempACT3D.DetermineArchingRatios(MyN, MyW, DR_Side, MyST, DS, MyB, MySoils, TXT_Up, MyFRM, True, True, MyST.EQ_Use, MyST.ActiveCFS.IsCalculated, RATACT_3D2D, MyScratch, OptRecordScratch, P3, Windex)
                                RATACT_3D2D.IsCalculated = True
                            End If
                        End If
                    Else
                        If Windex = 1 Then
                            Windex = Windex
                        End If
                        ' Trench setup uses a mesh of 2.0, or 0.5 when UnitSystem is above 1, and
                        ' a slurry unit weight of 1.1 times stage 0's water unit weight. The
                        ' trench runs from the first to the last wall-result elevation: for
                        ' example, EL from 10 down to -5 gives Dtrench 15.
                        Dim ts1 As New SlurryCombination
                        ts1.MyMesh = 2.0
                        If DS.ProjectInfo.UnitSystem > 1 Then ts1.MyMesh = 0.5
                        ts1.Dslurry = 0.0#
                        ts1.Gsl = DS.Staging(0).Water.g * 1.1
                        ts1.Top = MyW.RES.EL(0)
                        ts1.Dtrench = MyW.RES.EL(0) - MyW.RES.EL(MyW.RES.EL.GetUpperBound(0))
                        ts1.Ls = MyST.ActiveCFS.Width3D
                        ts1.Cred = MyST.ActiveCFS.RC_Side
                        ts1.MyStage = MyN
                        ' At least 10 divisions are used. Nd 60 gives 15, while Nd 20 gives 5,
                        ' which is raised to 10.
                        ts1.nD = CInt(System.Math.Max(10, MyW.Nd / 4))
                        ts1.DSindex = DS_Index
                        ts1.Windex = Windex
                        ts1.IntelligentSearch = True
                        ts1.StartAminus = -8.0#
                        ts1.StartAplus = 10.0#

                        'Find left side slurry trench statibility geomety
                        Dim i As Integer
                        ' The trench is placed at the last left-surface point, or at the first
                        ' right-surface point when DR_Side is 1.
                        ts1.X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
                        Dim ELmax As Double = Math.Max(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, MyST.SurfaceR(0).Y)
                        If DR_Side = 1 Then ts1.X = MyST.SurfaceR(0).X

                        ts1.WaterEL = MODwater.Water_EL(MyN, ts1.X, DS, i, DS.Staging(0).S(MyN))
                        ' SLt is the lower of the wall top and the higher ground surface. Hmax is
                        ' the wall height below SLt, and SIt is the drop from SLt to the lower
                        ' surface.
                        Dim SLt As Double = Math.Min(ELmax, MyST.WallTopActive)
                        Dim Hmax As Double = SLt - MyST.WallBottomActive
                        Dim SIt As Double = SLt - Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, MyST.SurfaceR(0).Y)
                        Dim LulCur As Double
                        If MyST.ActiveCFS.UseHwall3D Then
                            LulCur = Hmax * MyST.ActiveCFS.Limit3DHP
                        Else
                            LulCur = SIt * MyST.ActiveCFS.Limit3DHP
                        End If
                        ' The loaded length is Hmax or SIt times Limit3DHP, capped at the 3D
                        ' width. For example, SIt 6 and Limit3DHP 2 give 12, which a Width3D of 8
                        ' caps to 8.
                        LulCur = Math.Min(LulCur, MyST.ActiveCFS.Width3D)

                        ts1.AnalyzeTrenchStabilityT(ts1, DS, ts1, False, LulCur, DR_Side, P3)
                        ' i is reset here from the trench results, so whatever Water_EL left in it
                        ' no longer matters.
                        i = ts1.EL.GetUpperBound(0)
                        Dim RATIOS(i) As Double, ELS(i) As Double
                        For m = 0 To i
                            ELS(m) = ts1.EL(m)
                            RATIOS(m) = 1.0#
                            ' Each ratio is simple-wedge FS over panel FS, floored at 0. For
                            ' example, 1.2 / 1.5 gives 0.8. Elevations with a panel FS of zero or
                            ' less keep the ratio 1.
                            If ts1.FSpanel(m) > 0.0# Then RATIOS(m) = Math.Max(ts1.FSsimpleWedge(m) / ts1.FSpanel(m), 0.0#)
                        Next
                        ' Both arrays are reversed together, so each ratio stays paired with its
                        ' elevation.
                        Array.Reverse(RATIOS)
                        Array.Reverse(ELS)
                        Dim Kratio As Double
                        MyST.ActiveCFS.ResetRAT2D3D(MyW, RATACT_3D2D.RATI, RATACT_3D2D.RATJ, RATACT_3D2D.EL)
                        ' Each wall node defaults to 1 and takes the ratio interpolated at its
                        ' elevation when Find_VALatX succeeds, floored at 0. RATI and RATJ always
                        ' receive the same value.
                        For m = 0 To MyW.RES.EL.GetUpperBound(0)
                            RATACT_3D2D.RATI(m) = 1.0#
                            RATACT_3D2D.RATJ(m) = 1.0#
                            If Find_VALatX(ELS, RATIOS, MyW.RES.EL(m), Kratio, 0) Then
                                RATACT_3D2D.RATI(m) = Math.Max(Kratio, 0.0#)
                                RATACT_3D2D.RATJ(m) = Math.Max(Kratio, 0.0#)
                            End If
                        Next
                        RATACT_3D2D.IsCalculated = True
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Only segments with WalerSectionType 1 get HYDsegs rebuilt. A Nothing list does nothing. On
    ''' Error Resume Next lets a failing segment be skipped while the loop continues.
    ''' </summary>
    Public Sub GenerateHYDwaleSegs(ByRef HW As List(Of WaleSegment), ByRef P3 As Project3D_Deep)
        On Error Resume Next
        If HW IsNot Nothing Then
            For i = 0 To HW.Count - 1
                If HW(i).WalerSectionType = 1 Then
                    HW(i).HYDsegs = HW(i).generateHydWaleSegList(P3)
                End If
            Next
        End If
    End Sub
    
    Partial Public Class DeepCalculatorSimple
       Public Shared ToBeCalculatedDS As New List(Of Integer)

       Public Shared OptionIgnoreParatieCommentsB As Boolean = True
        ''' <summary>
        ''' When True, PerformAutoDesignLEM's handlers that check this flag log the failure without
        ''' showing a message box.
        ''' </summary>
        Public Shared IgnoreCalcMessages As Boolean = False
        ''' <summary>
        ''' Side walls are generated for the section's stage count. Each wall-result set gets a new
        ''' Boring, filled from the section's boring, before its elevations are laid out.
        ''' </summary>
        Public Shared Sub SetSideWallResultsForFooting(ByRef DS As DesignSection, ByRef F As Footing, ByRef P3 As Project3D_Deep)
            Dim Ns As Integer = DS.GetNumberOfStages
            If (F.UseSideWalls) Then
                F.GenerateSideWalls(Ns)
                For Each w As PerimeterWall In F.SideWalls
                    For Each wr As WallResults In w.RES
                        Dim BT As New Boring(False, False)
                        P3.Borings(DS.BoringIndex).CopyTo(BT, False, False)
                        SetUpSideWallElevations(BT, DS, wr.RES)
                    Next
                Next
            End If
        End Sub
        ''' <summary>
        ''' Nd intervals give Nd+1 nodes from Top down to Top minus L. For example, Top 0, L 10 and
        ''' Nd 20 give nodes every 0.5. Nodes are then moved onto stage excavation levels and onto
        ''' the tops of the boring's layers.
        ''' </summary>
        Public Shared Sub SetUpSideWallElevations(ByRef MyB As Boring, ByRef DS As DesignSection, ByRef MyWres As WallBeamResults)

            Dim Ns As Integer = DS.GetNumberOfStages()
            Dim ELmid As Double
            Dim i As Integer, n As Integer


            ELmid = MyWres.Top

            Dim ELmin As Double = ELmid - MyWres.L

            Dim Ymy1 As Double = ELmid
            Dim Ymy2 As Double = ELmin
            Dim YMyL As Double = Ymy1 - Ymy2
            Dim Nbed As Integer = MyWres.Nd
            Dim JB As Integer = 0
            Dim stL As Integer
            Dim eli As Double
            For i = 0 To MyWres.Nd
                MyWres.EL(i) = Ymy1 - YMyL * (i) / Nbed
            Next

            ' Each stage's excavation level is the last left-surface point. If it falls strictly
            ' between two nodes, the nearer node moves onto it, and ties move the lower node. For
            ' example, nodes -0.5 and -1 with a level of -0.8 give d1 0.3 and d2 0.2, so the -1
            ' node becomes -0.8. Node 0 is never moved.
            For n = 0 To DS.Stages.Count - 1
                stL = DS.Stages(n).SurfaceL.GetUpperBound(0)
                eli = DS.Stages(n).SurfaceL(stL).Y
                For i = 1 To Nbed
                    If eli < MyWres.EL(i - 1) And eli > MyWres.EL(i) Then
                        Dim d1 As Double = Math.Abs(MyWres.EL(i - 1) - eli)
                        Dim d2 As Double = Math.Abs(eli - MyWres.EL(i))
                        If d1 < d2 And i - 1 > 0 And i - 1 > 0 Then
                            MyWres.EL(i - 1) = eli
                        End If
                        If d1 >= d2 Then
                            MyWres.EL(i) = eli
                        End If
                    End If
                    ' Once a node equals the level, later nodes are not checked for this stage.
                    If MyWres.EL(i) = eli Then Exit For
                Next
            Next


            ' Layers are walked in order with n. When the top of layer n+1 lies between nodes i
            ' and i+1, the nearer node moves onto it, ties go to the upper node, and n advances to
            ' the next layer.
            n = 0
            For i = 0 To Nbed - 1

                ' The i + 1 < Nbed test leaves the last interval, between nodes Nbed-1 and Nbed,
                ' unchecked for layer snapping.
                If MyB.Nlayers > 1 And n < MyB.Nlayers And i + 1 < Nbed Then
                    If MyB.MyLayers(n + 1).EL <= MyWres.EL(i) And MyB.MyLayers(n + 1).EL > MyWres.EL(i + 1) Then
                        Dim d1 As Double = Math.Abs(MyWres.EL(i) - MyB.MyLayers(n + 1).EL)
                        Dim d2 As Double = Math.Abs(MyB.MyLayers(n + 1).EL - MyWres.EL(i + 1))
                        If d1 <= d2 Then MyWres.EL(i) = MyB.MyLayers(n + 1).EL
                        If d1 > d2 Then MyWres.EL(i + 1) = MyB.MyLayers(n + 1).EL
                        n = n + 1
                        ' n is clamped to Nlayers, which stops further snapping because the loop
                        ' requires n below Nlayers.
                        If n > MyB.Nlayers Then n = MyB.Nlayers
                    End If
                End If

            Next
        End Sub
       
    End Class
End Module

' Works out the shaft geometry of a pile along its stress points: the friction integral over a
' length of shaft, the effective diameter and perimeter at a point, and the per-point shaft
' diameter, fin diameter and x/y widths written back into the StressPoint arrays. Return_ShaftGEO
' integrates SP.tf_shaft with the trapezoid rule, using either one constant perimeter or per-point
' perimeters from Return_ShaftGroutPerimeterAtPoint. Set_Dshaft_AtStressPoints fills the arrays
' for a helical anchor through Return_ShaftGroutDiameterAtPoint and
' GetFinEffectiveDepthAtPosition. The NH and StoneColumns variants instead find each point's
' segment in HP.Li and interpolate across tapered segments. Fin configurations are looked up by
' tag in Project3D.PileFinConfigs, and a failed lookup leaves fins out.
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' Sums friction times perimeter over the shaft from the segment that starts at point iFix
        ''' up to the last point whose distance from start is not beyond Llimit. Example with a
        ''' constant perimeter: points at 0, 1 and 2 with tf 10, 20 and 30, iFix 0 and Llimit 1.5
        ''' give only the first segment, 1 * (10 + 20) / 2 = 15, which is then multiplied by the
        ''' perimeter.
        ''' </summary>
        Public Function Return_ShaftGEO(ByRef H As Helical_Anchor, ByRef DS As DesignSection, ByRef SP As StressPoint, ByRef HP As Helical_Pile, ByRef Llimit As Double, ByVal OptConsiderFINS As Boolean) As Double

            Dim Area As Double = 0
            Dim DTemp As Double = H.Dp * DS.ProjectInfo.ConvDX
            Dim pTemp As Double = DTemp * Math.PI * DS.ProjectInfo.ConvDX
            Dim DTEMP1 As Double = DTemp * Math.PI

            ' A non-zero SectionType means a non-circular section, so the user-entered perimeter
            ' replaces the circular one.
            If H.SectionType <> 0 Then pTemp = H.PerimeterUser * DS.ProjectInfo.ConvDX

            ' OptShaftUNFIXED stays True only while the perimeter can be treated as constant along
            ' the shaft. Grout of limited length, an external pipe, external RC or a resolved fin
            ' configuration make the perimeter vary with depth, so those cases switch to the
            ' per-point branch.
            Dim OptShaftUNFIXED As Boolean = True
            If HP.ShaftIsGrouted Then
                If HP.ShaftGroutLimitLength Then OptShaftUNFIXED = False
            End If
            If H.HasExternalPipe Then OptShaftUNFIXED = False
            If H.HasExternalRC Then OptShaftUNFIXED = False

            ' Integration begins after index iFix, so points at or above it add nothing.
            Dim iFix = Return_iLfix(SP, HP)
            Dim TEMP As Double
            Dim i As Integer
            Dim index As Integer
            Dim MyFIN As PileFinConfiguration = Nothing

            If OptConsiderFINS Then
                If H.HasFins Then
                    ' A tag missing from Project3D.PileFinConfigs gives a negative index, and the
                    ' fins are then ignored here.
                    index = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, H.MyFin.CONFIG_TAG)
                    If index >= 0 Then
                        OptShaftUNFIXED = False
                        MyFIN = Project3D.PileFinConfigs(index)
                    End If
                End If
            End If


            ' In the constant branch the perimeter is the larger of the shaft and grout circles
            ' for full-length grout, the user perimeter for a non-circular section, and otherwise
            ' the circle of H.Dp.
            If OptShaftUNFIXED Then
                If HP.ShaftIsGrouted Then
                    DTemp = System.Math.Max(DTemp, HP.ShaftGroutDiameter * DS.ProjectInfo.ConvDX)
                    DTEMP1 = DTemp * Math.PI
                ElseIf H.SectionType <> 0 Then
                    DTEMP1 = pTemp
                End If

                ' When iFix is already the last index the loop does not run and the result is
                ' zero.
                For i = iFix + 1 To SP.X.GetUpperBound(0)
                    ' The loop stops at the first point past Llimit, so no later point is added
                    ' even if it lies closer.
                    If StressPointDistanceFromStart(i, SP) > Llimit Then
                        Exit For
                    End If
                    ' Trapezoid rule: segment length times the mean of the friction values at its
                    ' two ends.
                    TEMP = StressPointDistanceFromNodes(i - 1, i, SP) * (SP.tf_shaft(i) + SP.tf_shaft(i - 1)) * 0.5
                    Area = Area + TEMP
                Next
                Return Area * DTEMP1
            Else
                ' pToid carries the perimeter of the previous point, so each segment uses the mean
                ' perimeter of its two ends.
                Dim pToid As Double
                Dim pTotx As Double
                If MyFIN Is Nothing Then
                    ' The starting perimeter is taken at point iFix, so the first segment averages
                    ' point iFix with point iFix+1.
                    pToid = Return_ShaftGroutPerimeterAtPoint(SP, iFix, H, DS, HP, Nothing)
                    For i = iFix + 1 To SP.X.GetUpperBound(0)
                        If StressPointDistanceFromStart(i, SP) > Llimit Then
                            ' Leaving at the first point past Llimit returns the same sum that the
                            ' loop has built so far.
                            Return (Area)
                        End If
                        pTotx = Return_ShaftGroutPerimeterAtPoint(SP, i, H, DS, HP, Nothing)
                        ' Example: segment length 1, tf 10 and 20, perimeters 0.3 and 0.5 give 1 *
                        ' 15 * 0.4 = 6.
                        TEMP = StressPointDistanceFromNodes(i - 1, i, SP) * (SP.tf_shaft(i) + SP.tf_shaft(i - 1)) * 0.5 * (pTotx + pToid) / 2
                        pToid = pTotx
                        Area = Area + TEMP
                    Next
                Else
                    ' Same integration as above, but MyFIN is passed so the perimeter can follow
                    ' the fins over their span.
                    pToid = Return_ShaftGroutPerimeterAtPoint(SP, iFix, H, DS, HP, MyFIN)
                    For i = iFix + 1 To SP.X.GetUpperBound(0)
                        If StressPointDistanceFromStart(i, SP) > Llimit Then
                            Return (Area)
                        End If
                        pTotx = Return_ShaftGroutPerimeterAtPoint(SP, i, H, DS, HP, MyFIN)
                        TEMP = StressPointDistanceFromNodes(i - 1, i, SP) * (SP.tf_shaft(i) + SP.tf_shaft(i - 1)) * 0.5 * (pTotx + pToid) / 2
                        pToid = pTotx
                        Area = Area + TEMP
                    Next
                End If

                Return (Area)
            End If
        End Function

        ''' <summary>
        ''' Builds an equivalent diameter at point iP. It starts from H.Dp and takes the larger of
        ''' that and the external RC height (only when requested), the external pipe diameter and
        ''' the grout diameter, each only where it applies by depth. Inside the fin span it then
        ''' replaces the result by the smaller fin perimeter divided by pi.
        ''' </summary>
        Public Function Return_ShaftGroutDiameterAtPoint(ByRef SP As StressPoint, ByRef iP As Integer, ByRef H As Helical_Anchor, ByRef DS As DesignSection, ByRef HP As Helical_Pile, ByVal OptIncludeExternalRC As Boolean, Optional MyFIN As PileFinConfiguration = Nothing) As Double
            Dim DTemp As Double = H.Dp * DS.ProjectInfo.ConvDX
            Dim x As Double = StressPointDistanceFromStart(iP, SP)

            If OptIncludeExternalRC Then
                If H.HasExternalRC Then
                    ' External RC and pipe apply only from the start of the pile down to
                    ' HP.Lexternal.
                    If x <= HP.Lexternal Then
                        DTemp = System.Math.Max(DTemp, H.RC.H * DS.ProjectInfo.ConvDX)
                    End If
                End If
            End If

            If H.HasExternalPipe Then
                If x <= HP.Lexternal Then DTemp = System.Math.Max(DTemp, H.ExternalPipe.Dp * DS.ProjectInfo.ConvDX)
            End If

            If HP.ShaftIsGrouted Then
                If HP.ShaftGroutLimitLength = False Then
                    DTemp = System.Math.Max(DTemp, HP.ShaftGroutDiameter * DS.ProjectInfo.ConvDX)
                Else
                    ' Limited grout stops ShaftGrout_Offset above the end of Lfix + Lfree.
                    Dim xLimit As Double = HP.Lfix + HP.Lfree - HP.ShaftGrout_Offset
                    If x <= xLimit Then
                        DTemp = System.Math.Max(DTemp, HP.ShaftGroutDiameter * DS.ProjectInfo.ConvDX)
                    End If
                End If
            End If

            If H.HasFins Then
                If Not MyFIN Is Nothing Then
                    ' Fin start comes from the anchor's fin arrangement and the total pile length;
                    ' a negative start means the fins are not placed.
                    Dim L As Double = HP.GetLength
                    Dim Lstart As Double = H.MyFin.GetLstart(L, 0)
                    If Lstart >= 0 Then
                        ' The fin span includes both ends here.
                        If x >= Lstart And x <= Lstart + MyFIN.GetLength(DS.ProjectInfo.ConvDX) Then
                            Dim Di As Double = MyFIN.ReturnFinAtDepth(x, DS.ProjectInfo.ConvLD, Lstart, True)
                            Dim pfull As Double = MyFIN.ReturnPerimeterFull(DTemp, Di, DS.ProjectInfo)
                            Dim pafin As Double = MyFIN.ReturnPerimeterArroundFins(DTemp, Di, DS.ProjectInfo)
                            ' The smaller of the full perimeter and the perimeter around the fins
                            ' is turned back into a circle diameter; for example, a perimeter of
                            ' 1.2 gives 1.2 / pi, about 0.382.
                            DTemp = System.Math.Min(pfull, pafin) / Math.PI
                        End If
                    End If
                End If
            End If

            Return DTemp
        End Function

        ''' <summary>
        ''' Returns Dp plus the fin depth at LPOS when LPOS lies within the fin span, both ends
        ''' included, and Dp alone otherwise. This overload takes the fin start from the anchor's
        ''' own fin arrangement.
        ''' </summary>
        Public Function GetFinEffectiveDepthAtPosition(ByRef MyFIN As PileFinConfiguration, ByRef LPOS As Double, ByRef H As Helical_Anchor, ByRef MyI As ProjectInformation, ByRef Dp As Double, ByRef LPILE As Double) As Double
            Dim Lstart As Double = H.MyFin.GetLstart(LPILE, 0)
            If Lstart >= 0 Then
                If LPOS >= Lstart And LPOS <= Lstart + MyFIN.GetLength(MyI.ConvDX) Then
                    Dim Di As Double = MyFIN.ReturnFinAtDepth(LPOS, MyI.ConvLD, Lstart, False)
                    Return (Dp + Di)
                Else
                    Return (Dp)
                End If
            Else
                Return (Dp)
            End If
        End Function
        ''' <summary>
        ''' Same as the overload above, but the fin start comes from the PileFinArrangement passed
        ''' in, so each arrangement of a pile can be checked in turn.
        ''' </summary>
        Public Function GetFinEffectiveDepthAtPosition(ByRef MyFIN As PileFinConfiguration, ByRef LPOS As Double, ByRef MyA As PileFinArrangement, ByRef MyI As ProjectInformation, ByRef Dp As Double, ByRef LPILE As Double) As Double
            Dim Lstart As Double = MyA.GetLstart(LPILE, 0)
            If Lstart >= 0 Then
                If LPOS >= Lstart And LPOS <= Lstart + MyFIN.GetLength(MyI.ConvDX) Then
                    Dim Di As Double = MyFIN.ReturnFinAtDepth(LPOS, MyI.ConvLD, Lstart, False)
                    Return (Dp + Di)
                Else
                    Return (Dp)
                End If
            Else
                Return (Dp)
            End If
        End Function
        ''' <summary>
        ''' Builds the perimeter at point iP from the section perimeter. Grout, then external pipe,
        ''' then external RC are applied in that order where each reaches the point, and within the
        ''' fin span the smaller fin perimeter wins. Because RC is applied after the pipe and
        ''' overwrites both values, RC governs wherever both apply.
        ''' </summary>
        Public Function Return_ShaftGroutPerimeterAtPoint(ByRef SP As StressPoint, ByRef iP As Integer, ByRef H As Helical_Anchor, ByRef DS As DesignSection, ByRef HP As Helical_Pile, Optional MyFIN As PileFinConfiguration = Nothing) As Double

            Dim DTemp As Double = H.Dp * DS.ProjectInfo.ConvDX
            Dim pToid As Double = H.Dp * Math.PI * DS.ProjectInfo.ConvDX
            If H.SectionType <> 0 Then
                pToid = H.PerimeterUser * DS.ProjectInfo.ConvDX
            End If

            Dim x As Double = StressPointDistanceFromStart(iP, SP)
            If HP.ShaftIsGrouted Then
                ' The grout runs over the full length, or down to Lfix + Lfree - ShaftGrout_Offset
                ' when limited.
                If HP.ShaftGroutLimitLength = False OrElse x <= HP.Lfix + HP.Lfree - HP.ShaftGrout_Offset Then
                    DTemp = System.Math.Max(DTemp, HP.ShaftGroutDiameter * DS.ProjectInfo.ConvDX)
                    ' Inside the grout, a user section narrower than the grout takes the perimeter
                    ' of the grout circle.
                    If H.SectionType <> 0 AndAlso H.Dp >= HP.ShaftGroutDiameter Then
                        pToid = H.PerimeterUser * DS.ProjectInfo.ConvDX
                    Else
                        pToid = DTemp * Math.PI
                    End If
                End If
            End If

            If H.HasExternalPipe Then
                If x <= HP.Lexternal Then
                    ' DTemp is overwritten with the pipe diameter instead of taking the larger
                    ' value, so any fin perimeter below is based on the pipe diameter.
                    DTemp = H.ExternalPipe.Dp * DS.ProjectInfo.ConvDX
                    ' The perimeter keeps the larger of the grout or section perimeter and the
                    ' pipe circle.
                    pToid = System.Math.Max(pToid, Math.PI * H.ExternalPipe.Dp * DS.ProjectInfo.ConvDX)
                End If
            End If

            If H.HasExternalRC Then
                If x <= HP.Lexternal Then
                    DTemp = H.RC.H * DS.ProjectInfo.ConvDX
                    ' External RC sets both diameter and perimeter outright, whatever grout or
                    ' pipe set before.
                    pToid = H.RC.H * Math.PI * DS.ProjectInfo.ConvDX
                End If
            End If

            If H.HasFins Then
                If Not MyFIN Is Nothing Then
                    Dim L As Double = HP.GetLength
                    Dim Lstart As Double = H.MyFin.GetLstart(L, 0)
                    If Lstart >= 0 Then
                        If x >= Lstart And x <= Lstart + MyFIN.GetLength(DS.ProjectInfo.ConvDX) Then
                            Dim Di As Double = MyFIN.ReturnFinAtDepth(x, DS.ProjectInfo.ConvLD, Lstart, True)
                            ' A zero fin depth keeps the shaft perimeter already found.
                            If Di > 0 Then
                                Dim pfull As Double = MyFIN.ReturnPerimeterFull(DTemp, Di, DS.ProjectInfo)
                                Dim pafin As Double = MyFIN.ReturnPerimeterArroundFins(DTemp, Di, DS.ProjectInfo)
                                ' The fin perimeters use DTemp as the core diameter, so they
                                ' reflect whichever of grout, pipe or RC last set it.
                                pToid = System.Math.Min(pfull, pafin)
                            End If
                        End If
                    End If
                End If
            End If

            Return pToid
        End Function

        ''' <summary>
        ''' Sets D_Shaft at each stress point from the non-helical section of the HP.Li segment that
        ''' contains the point. On tapered segments the diameter is instead taken from getD with the
        ''' fraction along the segment and the previous section.
        ''' </summary>
        Public Sub Set_Dshaft_AtStressPointsNH(ByRef SP As StressPoint, ByRef HP As Helical_Pile)
            Dim i As Integer
            Dim Li As Double
            Dim n As Integer
            Dim j As Integer
            Dim TIM As Single

            For i = 0 To SP.X.GetUpperBound(0)
                Li = StressPointDistanceFromStart(i, SP)

                ' The first segment whose isWithIn accepts the distance is used. Because n is not
                ' reset, a point no segment accepts reuses the previous point's segment, or
                ' segment 0 for the first point.
                For j = 1 To HP.Li.Count
                    If HP.Li(j - 1).isWithIn(Li) Then
                        n = j - 1
                        Exit For
                    End If
                Next

                SP.D_Shaft(i) = NonHelicalSections(HP.Li(n).NonHelicalIndex).getD

                ' TIM is the fraction of the way along the segment; a point at 3 in a segment
                ' starting at 2 with dL 4 gives 0.25.
                TIM = (Li - HP.Li(n).Li) / HP.Li(n).dL
                If HP.Li(n).IsTampered Then
                    SP.D_Shaft(i) = NonHelicalSections(HP.Li(n).NonHelicalIndex).getD(TIM, HP.Li(n).PreviousSection, True)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Sets xWidth and yWidth at each stress point from the section of its HP.Li segment,
        ''' interpolating on tapered segments. Then it widens them, and sets D_FINS, for every fin
        ''' arrangement on the pile that resolves to a configuration.
        ''' </summary>
        Public Sub Set_XYwidthsStressPointsNH(ByRef SP As StressPoint, ByRef HP As Helical_Pile, ByRef MyI As ProjectInformation)

            Dim WX_LIST As New List(Of Double)
            Dim WY_LIST As New List(Of Double)

            Dim i As Integer, j As Integer
            Dim CS As ConcreteSection
            For i = 0 To NonHelicalSections.Count - 1
                CS = NonHelicalSections(i).getConcreteSection
                If CS IsNot Nothing Then
                    ' Round and rectangular sections use Bf by H. Composite sections use the first
                    ' steel member: D both ways for pipes and rounds, bf by D otherwise. Any other
                    ' type uses H both ways.
                    Select Case CS.Type
                        Case enumCSType.ROUND
                            WX_LIST.Add(CS.Bf * MyI.ConvDX)
                            WY_LIST.Add(CS.H * MyI.ConvDX)
                        Case enumCSType.rectangle, enumCSType.RC_rect
                            WX_LIST.Add(CS.Bf * MyI.ConvDX)
                            WY_LIST.Add(CS.H * MyI.ConvDX)
                        Case enumCSType.composite
                            Select Case CS.SteelBMS(0).BM.Type
                                Case enumSteelProfileType.Pipe, enumSteelProfileType.Round
                                    WX_LIST.Add(CS.SteelBMS(0).BM.D * MyI.ConvDX)
                                    WY_LIST.Add(CS.SteelBMS(0).BM.D * MyI.ConvDX)
                                Case Else
                                    WX_LIST.Add(CS.SteelBMS(0).BM.bf * MyI.ConvDX)
                                    WY_LIST.Add(CS.SteelBMS(0).BM.D * MyI.ConvDX)
                            End Select
                        Case Else
                            WX_LIST.Add(CS.H * MyI.ConvDX)
                            WY_LIST.Add(CS.H * MyI.ConvDX)
                    End Select
                End If
            Next

            Dim Li As Double
            Dim n As Integer
            Dim TIM As Single
            Dim DX1, DY1 As Double
            Dim DX2, DY2 As Double
            For i = 0 To SP.X.GetUpperBound(0)
                Li = StressPointDistanceFromStart(i, SP)

                For j = 1 To HP.Li.Count
                    If HP.Li(j - 1).isWithIn(Li) Then
                        n = j - 1
                        Exit For
                    End If
                Next

                ' Tapered widths run linearly from the previous section at TIM 0 to the current
                ' one at TIM 1; 0.4 and 0.6 at TIM 0.25 give 0.45.
                TIM = (Li - HP.Li(n).Li) / HP.Li(n).dL
                If HP.Li(n).IsTampered Then
                    DX1 = WX_LIST(HP.Li(n).NonHelicalIndex)
                    DY1 = WY_LIST(HP.Li(n).NonHelicalIndex)
                    DX2 = WX_LIST(HP.Li(n).PreviousSection)
                    DY2 = WY_LIST(HP.Li(n).PreviousSection)
                    SP.xWidth(i) = DX2 + (DX1 - DX2) * TIM
                    SP.yWidth(i) = DY2 + (DY1 - DY2) * TIM
                Else
                    SP.xWidth(i) = WX_LIST(HP.Li(n).NonHelicalIndex)
                    SP.yWidth(i) = WY_LIST(HP.Li(n).NonHelicalIndex)
                End If
            Next

            If HP.MyFins.Count > 0 Then
                Dim Lpile As Double = HP.GetLength
                ' D_FINS is cleared once at every point before the fin arrangements are processed.
                For i = 0 To SP.X.GetUpperBound(0)
                    SP.D_FINS(i) = 0
                Next
                ' Each arrangement only raises D_FINS and the widths through Max, so the largest
                ' value over overlapping arrangements is kept.
                For Each FA As PileFinArrangement In HP.MyFins
                    Dim index As Integer = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, FA.CONFIG_TAG)
                    If Not index < 0 Then
                        ' Only a clone of the configuration is used here.
                        Dim MyFIN As PileFinConfiguration = Project3D.PileFinConfigs(index).Clone(True)
                        Dim Lstart As Double = FA.GetLstart(Lpile, 0)
                        Dim Lend As Double = Lstart + MyFIN.GetLength(Project3D.GeneralInfo.ConvDX)

                        If Lstart >= 0 Then
                            For i = 0 To SP.X.GetUpperBound(0)
                                Li = StressPointDistanceFromStart(i, SP)
                                ' The span includes Lstart but excludes Lend.
                                If Not (Li < Lstart Or Li >= Lend) Then
                                    ' Passing 0 as Dp returns the fin depth alone, converted by
                                    ' ConvDX; DtotY and DtotX add it on both sides of the shaft
                                    ' width.
                                    Dim FinX As Double = GetFinEffectiveDepthAtPosition(MyFIN, Li, FA, Project3D.GeneralInfo, 0, Lpile) * Project3D.GeneralInfo.ConvDX
                                    Dim DtotY As Double = 2 * FinX + SP.yWidth(i)
                                    Dim DtotX As Double = 2 * FinX + SP.xWidth(i)
                                    SP.D_FINS(i) = System.Math.Max(SP.D_FINS(i), DtotY)
                                    ' For two plates, the tip-to-tip span is projected by THETA;
                                    ' at 0 degrees the x width becomes at least DtotY and the y
                                    ' projection is zero.
                                    Select Case MyFIN.NPLATES
                                        Case 2
                                            Dim DXX As Double = Math.Abs(DtotY * Math.Cos(RAD(FA.THETA_DEG)))
                                            Dim DXY As Double = Math.Abs(DtotX * Math.Sin(RAD(FA.THETA_DEG)))
                                            SP.xWidth(i) = System.Math.Max(SP.xWidth(i), DXX)
                                            SP.yWidth(i) = System.Math.Max(SP.yWidth(i), DXY)
                                        Case Else
                                            ' Otherwise, NPLATES plates spaced evenly from THETA
                                            ' each reach half of DXmax from the axis, and the
                                            ' widths take the bounding box of the tips and the
                                            ' axis. Plates within 45 degrees of the x axis use
                                            ' DtotY and the rest use DtotX, so four plates at 0
                                            ' degrees span DtotY in x and DtotX in y.
                                            Dim THETA As Double = RAD(FA.THETA_DEG)
                                            Dim DTheta As Double = (2 * Math.PI / MyFIN.NPLATES)
                                            Dim DXi As Double
                                            Dim DXmax As Double = FinX
                                            Dim xMIN As Double = 0
                                            Dim xMAX As Double = 0
                                            Dim yMIN As Double = 0
                                            Dim yMAX As Double = 0
                                            For j = 1 To MyFIN.NPLATES
                                                If Math.Abs(Math.Cos(THETA)) >= 0.707 Then
                                                    DXmax = DtotY
                                                Else
                                                    DXmax = DtotX
                                                End If
                                                DXi = 0.5 * DXmax * Math.Cos(THETA)
                                                Dim DyI As Double = 0.5 * DXmax * Math.Sin(THETA)
                                                xMIN = System.Math.Min(DXi, xMIN)
                                                xMAX = System.Math.Max(DXi, xMAX)
                                                yMIN = System.Math.Min(DyI, yMIN)
                                                yMAX = System.Math.Max(DyI, yMAX)
                                                THETA += DTheta
                                            Next
                                            SP.xWidth(i) = System.Math.Max(SP.xWidth(i), System.Math.Abs(xMAX - xMIN))
                                            SP.yWidth(i) = System.Math.Max(SP.yWidth(i), System.Math.Abs(yMAX - yMIN))
                                    End Select
                                End If
                            Next

                        End If
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Same segment lookup as the NH routine, but diameters come from
        ''' Project3D.StoneColumnSections, and tapered segments use getDside with the previous
        ''' section.
        ''' </summary>
        Public Sub Set_Dshaft_AtStressPointsStoneColumns(ByRef SP As StressPoint, ByRef HP As Helical_Pile)

            For i = 0 To SP.X.GetUpperBound(0)
                Dim Li As Double = StressPointDistanceFromStart(i, SP)

                Dim n As Integer
                For j = 1 To HP.Li.Count
                    If HP.Li(j - 1).isWithIn(Li) Then
                        n = j - 1
                        Exit For
                    End If
                Next

                SP.D_Shaft(i) = Project3D.StoneColumnSections(HP.Li(n).NonHelicalIndex).D
                Dim TIM As Single = (Li - HP.Li(n).Li) / HP.Li(n).dL
                If HP.Li(n).IsTampered Then
                    SP.D_Shaft(i) = Project3D.StoneColumnSections(HP.Li(n).NonHelicalIndex).getDside(TIM, HP.Li(n).PreviousSection, True)

                End If
            Next

        End Sub

        ''' <summary>
        ''' Each stone column gives equal x and y widths of its D, and tapered segments interpolate
        ''' linearly between the previous and current sections as in the NH routine.
        ''' </summary>
        Public Sub Set_XYwidthsStressPointsStoneColumns(ByRef SP As StressPoint, ByRef HP As Helical_Pile, ByRef MyI As ProjectInformation)

            Dim WX_LIST As New List(Of Double)
            Dim WY_LIST As New List(Of Double)

            For Each SC As StoneColumn In Project3D.StoneColumnSections
                WX_LIST.Add(SC.D)
                WY_LIST.Add(SC.D)
            Next

            For i = 0 To SP.X.GetUpperBound(0)
                Dim Li As Double = StressPointDistanceFromStart(i, SP)

                Dim n As Integer
                For j = 1 To HP.Li.Count
                    If HP.Li(j - 1).isWithIn(Li) Then
                        n = j - 1
                        Exit For
                    End If
                Next

                Dim TIM As Single = (Li - HP.Li(n).Li) / HP.Li(n).dL
                If HP.Li(n).IsTampered Then
                    Dim DX1 As Double = WX_LIST(HP.Li(n).NonHelicalIndex)
                    Dim DY1 As Double = WY_LIST(HP.Li(n).NonHelicalIndex)
                    Dim DX2 As Double = WX_LIST(HP.Li(n).PreviousSection)
                    Dim DY2 As Double = WY_LIST(HP.Li(n).PreviousSection)
                    SP.xWidth(i) = DX2 + (DX1 - DX2) * TIM
                    SP.yWidth(i) = DY2 + (DY1 - DY2) * TIM
                Else
                    SP.xWidth(i) = WX_LIST(HP.Li(n).NonHelicalIndex)
                    SP.yWidth(i) = WY_LIST(HP.Li(n).NonHelicalIndex)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Fills D_Shaft, D_FINS, xWidth and yWidth for a helical anchor, with diameters from
        ''' Return_ShaftGroutDiameterAtPoint converted by ConvLD. Fins take part only when both
        ''' H.HasFins and OptConsiderFINS are set and the tag resolves to a configuration.
        ''' </summary>
        Public Sub Set_Dshaft_AtStressPoints(ByRef SP As StressPoint, ByRef H As Helical_Anchor, ByRef DS As DesignSection, ByRef HP As Helical_Pile, ByVal OptIncludeExternalRC As Boolean, ByVal OptConsiderFINS As Boolean)

            Dim index As Integer
            Dim MyFIN As PileFinConfiguration = Nothing
            If H.HasFins And OptConsiderFINS Then
                index = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, H.MyFin.CONFIG_TAG)
                If index >= 0 Then
                    MyFIN = Project3D.PileFinConfigs(index)
                End If
            End If

            ' Without a fin configuration, every point gets round widths equal to its shaft
            ' diameter and a D_FINS of zero.
            If MyFIN Is Nothing Then
                For i = 0 To SP.X.GetUpperBound(0)
                    SP.D_Shaft(i) = Return_ShaftGroutDiameterAtPoint(SP, i, H, DS, HP, OptIncludeExternalRC, Nothing) * DS.ProjectInfo.ConvLD
                    SP.D_FINS(i) = 0
                    SP.xWidth(i) = SP.D_Shaft(i)
                    SP.yWidth(i) = SP.D_Shaft(i)
                Next
                Exit Sub
            End If

            Dim L As Double = HP.GetLength
            Dim Lstart As Double = H.MyFin.GetLstart(L, 0)
            Dim Lend As Double = Lstart + MyFIN.GetLength(DS.ProjectInfo.ConvDX)

            ' When Lstart is negative, the fins are ignored and every point takes the shaft
            ' diameter.
            If Lstart >= 0 Then
                For i = 0 To SP.X.GetUpperBound(0)
                    Dim Li As Double = StressPointDistanceFromStart(i, SP)
                    SP.D_Shaft(i) = Return_ShaftGroutDiameterAtPoint(SP, i, H, DS, HP, OptIncludeExternalRC, Nothing) * DS.ProjectInfo.ConvLD
                    SP.D_FINS(i) = 0
                    ' Lend is excluded here although Return_ShaftGroutDiameterAtPoint includes it,
                    ' so a point exactly at Lend keeps D_FINS at zero and round widths.
                    If Li < Lstart Or Li >= Lend Then
                        SP.xWidth(i) = SP.D_Shaft(i)
                        SP.yWidth(i) = SP.D_Shaft(i)
                    Else
                        SP.xWidth(i) = SP.D_Shaft(i)
                        SP.yWidth(i) = SP.D_Shaft(i)
                        ' Passing D_Shaft as Dp makes FinX the shaft diameter plus the fin depth.
                        Dim FinX As Double = GetFinEffectiveDepthAtPosition(MyFIN, Li, H, DS.ProjectInfo, SP.D_Shaft(i), L)
                        Dim DSHAFT As Double = Return_ShaftGroutDiameterAtPoint(SP, i, H, DS, HP, OptIncludeExternalRC, MyFIN)
                        ' D_FINS is the equivalent diameter from the fin perimeter at this point.
                        SP.D_FINS(i) = DSHAFT * DS.ProjectInfo.ConvLD
                        Select Case MyFIN.NPLATES
                            Case 2
                                ' 2 * (D + Di) - D = D + 2 * Di, the tip-to-tip span of two
                                ' opposite plates; D 0.3 and Di 0.2 give 0.7.
                                FinX = 2 * FinX - SP.D_Shaft(i)
                                Dim DXX As Double = Math.Abs(FinX * Math.Cos(RAD(H.MyFin.THETA_DEG)))
                                Dim DXY As Double = Math.Abs(FinX * Math.Sin(RAD(H.MyFin.THETA_DEG)))
                                SP.xWidth(i) = System.Math.Max(SP.xWidth(i), DXX)
                                SP.yWidth(i) = System.Math.Max(SP.yWidth(i), DXY)
                            Case Else
                                ' Each plate tip lies FinX / 2 from the axis. Three plates from 0
                                ' degrees span 0.75 * FinX in x and about 0.866 * FinX in y.
                                Dim THETA As Double = RAD(H.MyFin.THETA_DEG)
                                Dim DTheta As Double = (2 * Math.PI / MyFIN.NPLATES)
                                Dim DXi As Double
                                Dim xMIN As Double = 0
                                Dim xMAX As Double = 0
                                Dim yMIN As Double = 0
                                Dim yMAX As Double = 0
                                For j = 1 To MyFIN.NPLATES
                                    DXi = 0.5 * FinX * Math.Cos(THETA)
                                    Dim DyI As Double = 0.5 * FinX * Math.Sin(THETA)
                                    xMIN = System.Math.Min(DXi, xMIN)
                                    xMAX = System.Math.Max(DXi, xMAX)
                                    yMIN = System.Math.Min(DyI, yMIN)
                                    yMAX = System.Math.Max(DyI, yMAX)
                                    THETA += DTheta
                                Next
                                SP.xWidth(i) = System.Math.Max(SP.xWidth(i), System.Math.Abs(xMAX - xMIN))
                                SP.yWidth(i) = System.Math.Max(SP.yWidth(i), System.Math.Abs(yMAX - yMIN))
                        End Select
                    End If

                Next
            Else
                ' A negative fin start means the arrangement is not placed, so every point is
                ' treated as if there were no fins.
                For i = 0 To SP.X.GetUpperBound(0)
                    SP.D_Shaft(i) = Return_ShaftGroutDiameterAtPoint(SP, i, H, DS, HP, OptIncludeExternalRC, Nothing) * DS.ProjectInfo.ConvLD
                    SP.D_FINS(i) = 0
                    SP.xWidth(i) = SP.D_Shaft(i)
                    SP.yWidth(i) = SP.D_Shaft(i)
                Next
            End If

        End Sub


    End Class

End Module

' Draws a report for one wale segment: a plan of the waler laid out along its length, with up to
' five result diagrams stacked in rows beneath it. Below the diagrams come a stress gradient, a
' length dimension carrying the section description, and leaders for the strut and anchor
' reactions. The main routine sets a row height in model units and carries a running offset down
' the page, so each diagram's place depends on which earlier flags are on. Scale helpers turn each
' result's maximum into a pixels-per-unit factor. All result values come from the segment's
' MyWaler data at stage MyN.
Imports HelixToolsDLL
Imports MODELER_Tools
Imports TSECTION
Imports CBIOS.Beams

Partial Module MOD_Wales3D
    Partial Public Class WaleSegment

#Region "DrawResults"

        ''' <summary>
        ''' Lays out the whole report, with the waler running from X=0 to its length. Rows are
        ''' spaced by MyY3, a negative model-unit step. MyY2 is the offset of the current row; it
        ''' moves down by MyY3 after each diagram that is drawn.
        ''' </summary>
        Public Sub DrawHorizontalStackReport(ByRef g As Graphics, ByRef MyN As Integer, ByRef WSG As List(Of WaleSection), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                                     ByRef MyHeight As Integer, ByRef MyWidth As Integer,
                                     ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef OptDrawBlackWhite As Boolean,
                                     ByRef MyDrawResults As Boolean(), ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef MyIndex As Integer, ByRef HWSG As List(Of HydraulicWale),
                                     ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)

            Dim ReethaForce As Boolean = True
            Dim MyW As Double
            Dim MyP1 As NODE
            Dim MyP2 As NODE
            Dim MyL As Double
            Dim Xo1, Yo1, Xo2, Yo2 As Double
            Dim WID As Double
            Dim HH As Integer
            ' MyP1 stays at the origin and MyP2 is placed at X=MyL, so the plan and every diagram
            ' share one straight axis of this length.
            MyL = ReturnLength(NN, NV, WP, P3.WaleSegments, True)
            MyP1 = New NODE(False)
            MyP2 = New NODE(False)
            HH = MyWaler.x.GetUpperBound(0)
            MyP2.X = MyL
            Dim MyV As Double
            ' Default row step: -15 model units, or -4 when UnitSystem is above 1.
            Dim MyY2 As Double = -15
            Dim MyY3 As Double = -15
            If MyI.UnitSystem > 1 Then
                MyY2 = -4
                MyY3 = -4
            End If
            ' HH counts the enabled result diagrams (flags 3, 8, 9, 28 and 10); it sizes the rows
            ' below.
            HH = 0
            If MyDrawResults(3) Then
                HH += 1
            End If
            If MyDrawResults(8) Then
                HH += 1
            End If
            If MyDrawResults(9) Then
                HH += 1
            End If
            If MyDrawResults(28) Then
                HH += 1
            End If
            If MyDrawResults(10) Then
                HH += 1
            End If


            ' With two or more diagrams, the free height is split into HH+3 rows. Example:
            ' MyHeight 800, Bottom 50, ScaleX 10 and HH 2 give -(800-500)/(5*10) = -6 units per
            ' row.
            If HH > 1 Then
                MyY2 = -(MyHeight - (MyI.Bottom * MyG.ScaleX)) / ((HH + 3) * MyG.ScaleX)
                MyY3 = MyY2
            End If


            ' For section type 1, a copy of the segment is drawn instead, with its hydraulic
            ' sub-segments regenerated between MyP1 and MyP2. The plan is shifted by the main
            ' section depth times ConvDX, and auto offset is passed as True.
            If Not WalerSectionType = 1 Then
                DrawPlan(True, MyN, g, WSG, MyP1, MyP2, MyG, MyI, Xo, Yo, SCLP, SCL, BETA, C_Off, AutoC_off, OptDrawBlackWhite, False, HWSG, P3, False)
            Else
                Dim MyWaleSegment As WaleSegment = New WaleSegment(False, P3)
                CopyTo(MyWaleSegment, True, P3)
                If MyWaleSegment.HYDsegs IsNot Nothing Then
                    MyWaleSegment.HYDsegs = MyWaleSegment.generateHydWaleSegList(MyP1, MyP2)
                End If
                Dim YYY As Double = -HWSG(WL_Index).MainSection.D * P3.GeneralInfo.ConvDX
                MyWaleSegment.DrawPlan(True, MyN, g, WSG, MyP1, MyP2, MyG, MyI, Xo, Yo, SCLP, SCL, BETA, YYY, True, OptDrawBlackWhite, False, HWSG, P3, False)
            End If
            ' Pixel positions of the two ends for the length dimension, using the plan scale SCLP.
            ' Y is flipped against Ymax because screen Y grows downward.
            Xo1 = Xo + (MyP1.X - MyG.Xmin) * SCLP
            Yo1 = Yo + (MyG.Ymax - MyP1.Y) * SCLP
            Xo2 = Xo + (MyP2.X - MyG.Xmin) * SCLP
            Yo2 = Yo + (MyG.Ymax - MyP2.Y) * SCLP
            WID = Return_MyPlanWidth(WSG, HWSG, WL_Index, P3, True)

            MyY3 = MyY2
            Dim MyWale As WalerBeamResults
            Dim NofElem As Integer = MyWaler.l.GetUpperBound(0)
            ' MyWale is a one-stage results copy holding only stage MyN at RES(0), so the diagram
            ' routines are called with stage index 0.
            resetBasicWalerResults(MyWale, NofElem)
            ReDim MyWale.RES(0)
            CopyWalerBeamStageResults(MyWaler.RES(MyN), MyWale.RES(0))
            ReDim MyWale.x(NofElem)
            ReDim MyWale.y(NofElem)
            ReDim MyWale.l(NofElem)

            ' Both x and l receive the element stations from MyWaler.l. That keeps the diagrams on
            ' the same length axis as the plan.
            For I As Integer = 0 To NofElem
                MyWale.x(I) = MyWaler.l(I)
                MyWale.l(I) = MyWaler.l(I)
            Next

            ' The waler names at each end are optional labels; any exception while drawing them is
            ' swallowed, so the report still renders.
            If StartWalerIndex >= 0 Then
                'write Upper Note string
                Try
                    DrawAxisNoteVertical(g, Xo, Yo, 0, 0, MyG, "Waler: " & P3.WaleSegments(StartWalerIndex).Name, Brushes.Black, MyFontLarge)
                Catch ex As Exception

                End Try
            End If

            If EndWalerIndex >= 0 Then
                Try
                    ' The end label is pushed right of the end by one large-font height, converted
                    ' to model units.
                    Dim MyX As Double = MyL + MyFontLarge.Height / MyG.ScaleX
                    DrawAxisNoteVertical(g, Xo, Yo, MyX, 0, MyG, "Waler: " & P3.WaleSegments(EndWalerIndex).Name, Brushes.Black, MyFontLarge)
                Catch ex As Exception

                End Try
            End If

            MyY3 = MyY2
            ' MyW, 75% of a row height, is the target amplitude for each diagram. MyY2 starts one
            ' and a half row steps below the axis.
            MyW = Math.Abs(MyY3 * 0.75)
            MyY2 += 0.5 * MyY3
            Dim IntV As Double
            If MyDrawResults(3) Then
                ' The line-load row alone is dropped an extra 2*WID. The IntV added back
                ' afterwards cancels that drop, so the following rows still step by exactly MyY3.
                IntV = WID * 2
                MyY2 += -IntV
                MyV = DrawScale_LineLoad(P3.WaleSegments, MyI, MyG, MyW)
                Draw_Waler_LineLoad(g, 0, MyWale, MyG, MyV, Xo, Yo, DrawResultsSettings(3).MyFillBrush, MyY2, P3.GeneralInfo, ReethaForce)
                ' Row labels take -MyY2, because the offset is negative while the note routine
                ' expects a Y measured upward from the axis.
                DrawAxisNoteVertical(g, Xo, Yo, 0, -MyY2, MyG, "Line load", Brushes.Black, MyFontLarge)
                DrawHorizontalDSloadingAssume(g, MyN, P3.WallPerimeters(WP_Index), Xo, Yo, P3.DesignSections, -MyY2, MyG, P3.GeneralInfo)
                MyY2 += MyY3 + IntV
            End If
            If MyDrawResults(8) Then
                MyV = DrawScale_Moment(P3.WaleSegments, MyI, MyG, MyW)
                Draw_Waler_Moments(g, 0, MyWale, MyG, MyV, Xo, Yo, DrawResultsSettings(8).MyFillBrush, MyY2, P3.GeneralInfo, ReethaForce)
                DrawAxisNoteVertical(g, Xo, Yo, 0, -MyY2, MyG, "Moment M", Brushes.Black, MyFontLarge)
                MyY2 += MyY3
            End If
            If MyDrawResults(9) Then
                MyV = DrawScale_Shears(P3.WaleSegments, MyI, MyG, MyW)
                Draw_Waler_Shears(g, 0, MyWale, MyG, MyV, Xo, Yo, DrawResultsSettings(9).MyFillBrush, MyY2, P3.GeneralInfo, ReethaForce)
                DrawAxisNoteVertical(g, Xo, Yo, 0, -MyY2, MyG, "Shear V", Brushes.Black, MyFontLarge)
                MyY2 += MyY3
            End If
            If MyDrawResults(10) Then
                MyV = DrawScale_Displacement(P3.WaleSegments, MyI, MyG, MyW)
                Draw_Waler_Displacements(g, 0, MyWale, MyG, MyV, Xo, Yo, DrawResultsSettings(10).MyFillBrush, MyY2, P3.GeneralInfo, ReethaForce)
                DrawAxisNoteVertical(g, Xo, Yo, 0, -MyY2, MyG, "Displacement DY", Brushes.Black, MyFontLarge)
                MyY2 += MyY3
            End If
            ' Axial is drawn last even though its flag is counted before flag 10. Only the count
            ' matters for row height.
            If MyDrawResults(28) Then
                MyV = DrawScale_axial(P3.WaleSegments, MyI, MyG, MyW)
                Draw_Waler_Axial(g, 0, MyWale, MyG, MyV, Xo, Yo, DrawResultsSettings(28).MyFillBrush, MyY2, P3.GeneralInfo, ReethaForce)
                DrawAxisNoteVertical(g, Xo, Yo, 0, -MyY2, MyG, "Axial P", Brushes.Black, MyFontLarge)
                MyY2 += MyY3
            End If

            ' All y stations get one constant level: two plan widths plus half a row, less 10
            ' pixels in model units. The stress gradient and the dimensions are drawn along this
            ' line.
            MyWale.y(0) = (2 * WID) + (Math.Abs(MyY3) / 2) - (10 / MyG.ScaleX)
            Dim N2 As Integer = MyWale.y.GetUpperBound(0)
            For I = 0 To N2
                MyWale.y(I) = MyWale.y(0)
            Next

            DrawStressGradient(g, MyN, MyWale, P3.WaleSections, Xo, Yo, MyP1, MyP2, MyG, 0, P3.HydraulicWalers, WL_Index, P3)
            ' The dimension line is offset by one plan width converted to whole pixels.
            Dim LEN As Integer = WID * MyG.ScaleX
            Dim LT As String = "L= " & Math.Round(MyL, 3) & P3.GeneralInfo.UnitL & " " & ReturnWaleDescription(P3.WaleSections(WL_Index), True, P3)
            ' The azimuth minus 90 degrees is the waler's angle off the reference direction. It is
            ' only added to the text when it is not zero.
            Dim Angl As Double = WaleSegment_AzAngle(P3.WaleSections, P3.DesignSections, P3.WallPerimeters) - 90
            If Not Angl = 0 Then
                LT = LT & ", " & GREEK_ALPHA & ".waler = " & Math.Round(Angl, 1) & "deg."
            End If
            DrawDimension(g, Xo1, Yo1, Xo2, Yo2, 15, -LEN, LT, Color.Black, MyFontMedium)

            MyP1.Y = MyWale.y(0)
            MyP2.Y = MyP1.Y
            DrawMyDimensions(g, MyG, Xo, Yo, MyN, MyIndex, MyP1, MyP2, P3, True)

            ' The reaction arrow scale makes the largest support reaction about 40% of a row in
            ' pixels. Example: row 6, ScaleX 10 and max reaction 200 give 0.12 px per unit, so 200
            ' draws 24 px long. With no reactions, the fixed value 0.4 is kept.
            MyV = 0.4
            Dim MaxReaction As Double = MOD_3D_ProjectDraw.ProjectPlanDraw.DrawPlan_MaxSupportReaction(P3.Struts3D, P3.Anchors3D)
            If Not MaxReaction = 0 Then
                MyV = 0.4 * Math.Abs(MyY3) * MyG.ScaleX / Math.Abs(MaxReaction)
            End If
            ' The reactions are drawn half a plan width below the axis.
            DrawHorizontalStack_SupportReactions(g, MyN, MyIndex, P3.Struts3D, P3.Anchors3D, Xo, Yo, MyG, -WID / 2, MyV, NN, NV, WP, P3)
        End Sub

        ''' <summary>
        ''' Returns pixels per unit of line load, so that the largest line load spans half of VALL
        ''' in pixels: 0.5*VALL*ScaleX/max. A non-null list is read at index 0 and needs at least
        ''' one segment. Unlike the other scales, this one falls back to 0 when there is no list or
        ''' the maximum is zero.
        ''' </summary>
        Public Function DrawScale_LineLoad(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyV As Double
            Dim CV As Double
            If Not WL3 Is Nothing Then
                MyV = WL3(0).ReturnMaxLineLoad(WL3)
            End If
            If Not MyV = 0 Then
                CV = 0.5 * VALL * MyG.ScaleX / MyV
            End If
            Return CV
        End Function
        ''' <summary>
        ''' Same rule as the line-load scale, but it falls back to 1. Example: VALL 4.5, ScaleX 10
        ''' and a maximum of 150 give 0.15 px per unit, so 150 draws 22.5 px.
        ''' </summary>
        Public Function DrawScale_Displacement(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyV As Double
            Dim CV As Double = 1
            If Not WL3 Is Nothing Then
                MyV = WL3(0).ReturnMaxDisplacements(WL3)
            End If
            If Not MyV = 0 Then
                CV = 0.5 * VALL * MyG.ScaleX / MyV
            End If
            Return CV
        End Function
        Public Function DrawScale_Moment(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyV As Double
            Dim CV As Double = 1
            If Not WL3 Is Nothing Then
                MyV = WL3(0).ReturnMaxMoments(WL3)
            End If
            If Not MyV = 0 Then
                CV = 0.5 * VALL * MyG.ScaleX / MyV
            End If
            Return CV
        End Function
        Public Function DrawScale_Shears(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyV As Double
            Dim CV As Double = 1

            If Not WL3 Is Nothing Then
                MyV = WL3(0).ReturnMaxShears(WL3)
            End If
            If Not MyV = 0 Then
                CV = 0.5 * VALL * MyG.ScaleX / MyV
            End If
            Return CV
        End Function

        Public Function DrawScale_axial(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyV As Double
            Dim CV As Double = 1
            If Not WL3 Is Nothing Then
                ' The axial maximum is inflated by 1.5 before scaling, so the axial diagram
                ' reaches only a third of VALL rather than half.
                MyV = WL3(0).ReturnMaxAxial(WL3) * 1.5
            End If
            If Not MyV = 0 Then
                CV = 0.5 * VALL * MyG.ScaleX / MyV
            End If
            Return CV
        End Function
        ''' <summary>
        ''' Shortcut that describes the section chosen by this segment's WL_Index.
        ''' </summary>
        Public Function ReturnWaleDescription(optFull As Boolean, ByRef WaleSections As List(Of WaleSection), ByRef p3 As Project3D_Deep) As String
            Return ReturnWaleDescription(WaleSections(WL_Index), optFull, p3)
        End Function

        ''' <summary>
        ''' Builds a text label according to the segment's waler type. Beam sections give the
        ''' designation, with an "nx" prefix for multiple beams; RC sections give width x height.
        ''' The full form adds material strengths and the section name. Hydraulic and timber labels
        ''' read their lists at WL_Index and ignore WSEC.
        ''' </summary>
        Public Function ReturnWaleDescription(ByRef WSEC As WaleSection, optFull As Boolean, ByRef P3 As Project3D_Deep) As String
            ' If any lookup fails, control jumps to the return and yields whatever text was built
            ' so far. A type matched by no case returns Nothing.
            On Error GoTo err_
            Dim S As String
            Select Case WalerSectionType
                Case TypeWale_BEAM
                    Select Case WSEC.Type
                        Case WaleSectionType.UNIFORM
                            If WSEC.UseMultipleBeams Then
                                S = WSEC.nBeams & "x"
                            End If
                            S = S & WSEC.BM.DES
                            If optFull Then
                                S = S & "/Fy= " & Math.Round(P3.Steel(WSEC.SteelMatIndex).Ft(0), 3) & P3.GeneralInfo.UnitFy
                                S = S & " (Section: " & WSEC.Name & ")"
                            End If
                        Case WaleSectionType.RC
                            S = S & WSEC.SL.Bf & "x" & WSEC.SL.H
                            If optFull Then
                                ' Concrete and rebar strengths are both printed with UnitFy.
                                S = S & "/Fc= " & Math.Round(P3.Concrete(WSEC.ConcMatIndex).Fb, 3) & P3.GeneralInfo.UnitFy
                                S = S & "/Fy= " & Math.Round(P3.RebarSteel(WSEC.RebarMatIndex).Fb, 3) & P3.GeneralInfo.UnitFy
                                S = S & " (Section: " & WSEC.Name & ")"
                            End If
                    End Select
                Case TypeWALE_HYDRAULIC
                    S = "Hydraulic waler: " & P3.HydraulicWalers(WL_Index).Name & " by " & P3.HydraulicWalers(WL_Index).Manufacturer
                Case TypeWALE_TIMBER
                    S = "Timber waler: " & P3.TimberWalerSections(WL_Index).Name
            End Select
err_:
            Return S
        End Function
        ''' <summary>
        ''' Writes a label rotated -89 degrees beside the axis at model point (MyX, MyY). The text
        ''' is measured first, because after rotation its height runs along X and its width along Y.
        ''' </summary>
        Public Sub DrawAxisNoteVertical(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyX As Double, ByRef MyY As Double, ByRef MyG As GraphSetting, ByRef MyNote As String, ByRef MyBrush As Brush, ByRef MyFont As Font)
            Dim Xo1 As Integer
            Dim Yo1 As Integer
            Dim Xx As Integer = g.MeasureString(MyNote, MyFont).Height
            Dim YY As Integer = g.MeasureString(MyNote, MyFont).Width
            ' Shifting left by the text height puts the rotated label just left of MyX.
            Xo1 = Xo + ((MyX - MyG.Xmin) * MyG.ScaleX) - Xx
            ' Shifting down by half the text width centres the rotated label on MyY.
            Yo1 = Yo + ((MyG.Ymax - MyY) * MyG.ScaleX) + YY / 2
            RotateString(g, MyNote, -89, Xo1, Yo1, MyFont)
        End Sub
        ''' <summary>
        ''' Draws one leader per strut or anchor end on the waler, labelled with the reaction R, the
        ''' maximum Rmax and the support name. Each leader is drawn at the support's angle relative
        ''' to the waler, and an arc marks that angle.
        ''' </summary>
        Private Sub DrawHorizontalStack_SupportReactions(ByRef g As Graphics, ByRef MyN1 As Integer, ByRef MyIndex As Integer, ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D), ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef MyY As Double, ByRef SCLdraw As Double, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            ' BETA is the waler's horizontal angle turned back a quarter turn. Support angles are
            ' measured against it.
            Dim BETA As Double = GetHorizontalAngleRAD(NN, NV, WP, False)
            BETA += -Math.PI / 2
            Dim sngMyAngle As Double

            Dim Xo1 As Integer
            Dim Yo1 As Integer
            Dim W As Double
            Dim yf As Double
            Dim MyALP As Double
            Dim Fxmax As Double
            Dim NofAll As Integer = 0
            Dim strNote As String
            Dim MRS As Double
            Dim MyLoadsvR(NofAll) As Double
            Dim FF As Integer() = {2}
            Dim OO As Integer() = {0}
            Dim STruc As String

            Dim i As Integer
            Dim IDstruts As Integer() = New Integer(0) {}
            Dim M4 As Integer
            Dim A As Integer
            ' The stage index is clamped to the waler's last active stage, and again per support
            ' below, so a later stage reads that support's last result.
            i = Math.Min(MyN1, IsActive.GetUpperBound(0))

            Dim WID As Double = ReturnLength(NN, NV, WP, P3.WaleSegments, True)
            ' Fills four parallel arrays. MyLoadsvR holds positions along the waler, FF the
            ' support kind (0 strut, 1 anchor, 2 other), OO which end (0 start, 1 end) and
            ' IDstruts the index into the strut or anchor list.
            Call PositionAllAStrutAnchorWalerExtendedArrays(P3, i, MyLoadsvR, FF, OO, MyIndex, IDstruts, NN, NV, WP, P3.WaleSegments, True, WID)

            If Not IDstruts Is Nothing Then
                ' When IDstruts keeps a single entry (upper bound 0), no leader is drawn.
                If IDstruts.GetUpperBound(0) = 0 Then
                Else
                    For M4 = 0 To IDstruts.GetUpperBound(0)
                        A = FF(M4)
                        Select Case A
                            Case 0
                                i = Math.Min(MyN1, S3(IDstruts(M4)).IsActive.GetUpperBound(0))
                                STruc = S3(IDstruts(M4)).Name
                                Select Case OO(M4)
                                    Case 0
                                        sngMyAngle = S3(IDstruts(M4)).MyAngle(P3.NODES, P3.WaleSegments, True, WP, P3)
                                        MyALP = S3(IDstruts(M4)).MySupport.FxST(i)
                                    Case 1
                                        sngMyAngle = S3(IDstruts(M4)).MyAngle(P3.NODES, P3.WaleSegments, False, WP, P3)
                                        MyALP = S3(IDstruts(M4)).MySupport.FxEND(i)
                                End Select
                                Fxmax = S3(IDstruts(M4)).MySupport.Fx(i)
                            Case 1
                                i = Math.Min(MyN1, A3(IDstruts(M4)).IsActive.GetUpperBound(0))
                                STruc = A3(IDstruts(M4)).Name
                                Select Case OO(M4)
                                    Case 0
                                        ' For an anchor only the start end is used. Its reaction
                                        ' is reduced to the horizontal component by |cos(angleZ)|,
                                        ' and that same value is shown as Rmax.
                                        MyALP = A3(IDstruts(M4)).MySupport.FxST(i) * Math.Abs(Math.Cos(RAD(A3(IDstruts(M4)).angleZ)))
                                    Case 1
                                End Select
                                Fxmax = MyALP
                            Case 2 'NOT YET IMPLEMENTED
                        End Select
                        ' Kind 2 entries are skipped, so they get no leader.
                        If Not (FF(M4) = 2) Then
                            Xo1 = Xo + ((MyLoadsvR(M4) - MyG.Xmin) * MyG.ScaleX)
                            Yo1 = Yo + ((MyG.Ymax - MyY) * MyG.ScaleY)
                            ' W is the leader length in pixels.
                            W = MyALP * SCLdraw
                            strNote = "R= " & Math.Round(MyALP, P3.GeneralInfo.RoundF)
                            strNote = strNote & vbCrLf & "Rmax= " & Math.Round(Fxmax, P3.GeneralInfo.RoundF)
                            strNote = strNote & vbCrLf & STruc

                            'Rotation in RAD
                            yf = sngMyAngle - BETA
                            ' yf is the support direction relative to the waler, in radians,
                            ' turned a further quarter turn.
                            yf = yf + (-Math.PI / 2)
                            Dim start As Double = 0
                            Dim angle As Double = -yf
                            Dim AStr As String = Math.Abs(Math.Round((yf * 180 / Math.PI), 0))
                            ' When the arc would point left (cosine below zero), it is measured
                            ' from pi instead of from 0, which keeps the shown angle small.
                            ' Example: yf 2.0 gives angle -2.0 with a negative cosine. Then start
                            ' is pi and angle is 2*pi-2, so the arc spans pi-2, about 65 degrees.
                            If Math.Round(Math.Cos(angle), 3) < 0 Then
                                start = Math.PI
                                angle = start - (yf - start)
                                AStr = Math.Abs(Math.Round(((angle - start) * 180 / Math.PI), 0))

                            End If
                            MRS = Math.Round(((angle - start) * 180 / Math.PI), 0)

                            DrawLeaderAngle(g, Xo1, Yo1, start, angle, 1, 10, 15, AStr, Color.Red) 'en degrees
                            DrawLeaderTo(g, Xo1, Yo1, W, yf, 10, 0, strNote, Pens.Green, MyFontLarge, 10)

                        End If

                    Next

                End If
            End If


        End Sub

        ''' <summary>
        ''' Draws the assumed horizontal loading from the design section across the full waler
        ''' length. When loading patterns are enabled, each pattern is drawn over its own span.
        ''' </summary>
        Private Sub DrawHorizontalDSloadingAssume(ByRef g As Graphics, ByRef MyN As Integer, ByRef WP As WallPerimeter, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DS() As MOD_DesignSection.DesignSection, ByRef Yplot As Double, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation)
            Dim DS_Index = WP.DS_Index
            ' A segment flagged with a custom design section overrides the perimeter's design
            ' section.
            If WP.SEGS(WS_Index).UseCustomDS Then
                DS_Index = WP.SEGS(WS_Index).DSindex
            End If
            Dim SP_Index = Me.SP_Index
            ' The full length comes from the last station in MyWaler.l, so the base loading covers
            ' the whole waler.
            Dim MAXX As Double = MyWaler.l(MyWaler.l.GetUpperBound(0))
            DrawHorizontalLoadAssume(g, Yplot, MyN, DS_Index, SP_Index, DS, Xo, Yo, MyG, 0, MAXX, MyI)

            If Me.UseLoadingPatters Then
                ' Every pattern is drawn on one shared row, 40 pixels below the base loading, with
                ' the offset converted to model units by ScaleY.
                Dim Yplot2 As Double = Yplot + 40 / MyG.ScaleY
                If Not Me.LoadingPatterns.Count = 0 Then
                    Dim LL1 As Double
                    Dim LL2 As Double
                    For I = 0 To Me.LoadingPatterns.Count - 1
                        ' L1 and L2 are ordered, so a pattern entered from right to left still
                        ' draws from its smaller to its larger station.
                        LL1 = Math.Min(Me.LoadingPatterns(I).L1, LoadingPatterns(I).L2)
                        LL2 = Math.Max(Me.LoadingPatterns(I).L1, LoadingPatterns(I).L2)
                        DS_Index = Me.LoadingPatterns(I).DSindex
                        SP_Index = Me.LoadingPatterns(I).SPindex
                        DrawHorizontalLoadAssume(g, Yplot2, MyN, DS_Index, SP_Index, DS, Xo, Yo, MyG, LL1, LL2, MyI)
                    Next
                End If
            End If
        End Sub


#End Region

    End Class
End Module

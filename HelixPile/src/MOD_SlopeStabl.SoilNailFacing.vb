' Builds catalogues of steel bearing plates, picks the plates that fall inside dimension limits,
' and draws a plate section on a chart. It also keeps the geometry, per-stage settings and result
' arrays of a facing element (SoilNailFacing). GenerateFromLine sets up the facing line L and the
' stage flags, then calls GenerateDrawingLine, which calls GenerateReinforcementLines to derive
' the outline and bar lines that Draw paints. Stage-indexed arrays (IsActive, IncludeInShearCap,
' CustomEL) must keep the same upper bound, so the stage methods change all three together.
' ResetResults sizes the result arrays from a DesignSection, with per-nail arrays indexed by
' (nail, stage).
Imports System.Windows.Forms.DataVisualization.Charting
Imports ClipperLib
Imports GMap.NET.WindowsForms
Imports System.Text.Json
Imports DeepEx
Imports ZedGraph
Imports MathNet.Numerics.Statistics
Imports Newtonsoft
Imports System.Math

Partial Module MOD_SlopeStabl
#Region "F-BEARPLATE"
    Partial Public Class BearingPlate

        ''' <summary>
        ''' Appends one plate for every combination of thickness, width and height, so 2 thicknesses
        ''' × 3 widths × 4 heights add 24 plates; an empty input list adds none, and BPL is not
        ''' cleared first.
        ''' </summary>
        Public Shared Sub AddPlateRange(ByRef BPL As List(Of BearingPlate), ByRef thick1 As List(Of Double), ByRef B1 As List(Of Double), ByRef H1 As List(Of Double))

            For Each t In thick1
                For Each B11 In B1
                    For Each h2 In H1
                        Dim PL As New BearingPlate(True)
                        PL.t1 = t
                        PL.Btop = B11
                        PL.B = h2
                        PL.ShapeType = 1
                        ' The name is width x height x thickness, so B11=200, h2=300, t=20 gives
                        ' "PL200x300x20".
                        PL.Name = "PL" & B11 & "x" & h2 & "x" & t
                        BPL.Add(PL)
                    Next
                Next
            Next

        End Sub
        ''' <summary>
        ''' Square variant: the single width list sets both Btop and B, giving one plate per
        ''' thickness–width pair with ShapeType 0.
        ''' </summary>
        Public Shared Sub AddPlateRangeRect(ByRef BPL As List(Of BearingPlate), ByRef thick1 As List(Of Double), ByRef B1 As List(Of Double))

            For Each t In thick1
                For Each B11 In B1

                    Dim PL As New BearingPlate(True)
                    PL.t1 = t
                    PL.Btop = B11
                    PL.B = B11
                    PL.ShapeType = 0
                    PL.Name = "PL" & B11 & "x" & B11 & "x" & t
                    BPL.Add(PL)

                Next
            Next

        End Sub
        ''' <summary>
        ''' Draws the plate as a rectangle of width Btop and depth t1 that hangs below a reference
        ''' line. It is rotated by ANGRAD and placed at NREF, then mapped to screen pixels through
        ''' the GraphSetting window.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef NREF As NODE, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation,
                        ByRef ANGRAD As Double, ByRef FillColor As Color, ByRef GRP As System.Drawing.Drawing2D.GraphicsPath)

            Dim CS(3) As Point


            'get coord
            Dim PTS As New List(Of Node3D)
            ' Half the width on each side of the origin centres the plate on NREF; with Btop=0.4
            ' and ConvDX=1 the corners sit at X=-0.2 and X=+0.2.
            Dim Bdraw = Btop * 0.5 * MyI.ConvDX
            Dim tdraw = t1 * MyI.ConvDX
            PTS.Add(New Node3D() With {.X = -Bdraw, .Y = 0})
            PTS.Add(New Node3D() With {.X = Bdraw, .Y = 0})
            PTS.Add(New Node3D() With {.X = Bdraw, .Y = -tdraw})
            PTS.Add(New Node3D() With {.X = -Bdraw, .Y = -tdraw})

            ' Rotation runs about the local origin before the move, so the plate turns about its
            ' own top-centre point and not about the chart origin.
            Rotate_CoordinatesMult(PTS, 0, 0, ANGRAD)
            Node3D.MoveList(PTS, NREF.X, NREF.Y, 0)


            'transform coordinates
            For i = 0 To 3
                ' X is measured from the window's left edge Xmin. Y is measured down from Ymax
                ' because screen Y grows downward, so higher model points land nearer the top.
                CS(i).X = Xo + (PTS(i).X - MyG.Xmin) * MyG.ScaleX
                CS(i).Y = Yo + (MyG.Ymax - PTS(i).Y) * MyG.ScaleY
            Next

            'draw
            GRP.AddLines(CS)
            ' GRP belongs to the caller and is not reset here, so any figures already in it are
            ' filled and outlined again along with this plate.
            GRP.CloseFigure()
            Using fb As New SolidBrush(FillColor)
                g.FillPath(fb, GRP)
            End Using
            g.DrawPath(Pens.Black, GRP)

        End Sub
        ''' <summary>
        ''' Returns the indices of the matching plates in PL, not the plates themselves. An empty PL
        ''' gives an empty list.
        ''' </summary>
        Public Shared Function ReturnListOfMatchingPlates(ByRef PL As List(Of BearingPlate), ByRef Hmin As Double, ByRef Hmax As Double, ByRef Lmin As Double, ByRef Lmax As Double, ByRef tMin As Double, ByRef tMax As Double) As List(Of Integer)
            Dim ID As New List(Of Integer)
            If PL.Count = 0 Then
                Return ID
            End If
            For n = 0 To PL.Count - 1
                If PL(n).PlateMatchesDimensionLimits(Hmin, Hmax, Lmin, Lmax, tMin, tMax) Then
                    ID.Add(n)
                End If
            Next

            Return ID
        End Function
        ''' <summary>
        ''' Btop is tested against the L limits, B against the H limits and t1 against the t limits,
        ''' all inclusive. Btop=200 with Lmin=150 and Lmax=250 passes, while Btop=250.1 fails.
        ''' </summary>
        Public Function PlateMatchesDimensionLimits(ByRef Hmin As Double, ByRef Hmax As Double, ByRef Lmin As Double, ByRef Lmax As Double, ByRef tMin As Double, ByRef tMax As Double) As Boolean
            If Btop >= Lmin And Btop <= Lmax Then
                If B >= Hmin And B <= Hmax Then
                    If t1 >= tMin And t1 <= tMax Then
                        Return True 'plate verify all conditions
                    End If
                End If
            End If

            Return False
        End Function
    End Class

#End Region
#Region "F- SOIL NAILS"

    Partial Public Class SoilNailFacing

        Public Name As String = ""
        Public SlabIndex As Integer
        ''' <summary>
        ''' Every per-stage array here is indexed by stage number and must share one upper bound;
        ''' ResetStages, CopyStage and DeleteStage keep the three stage-setting arrays in step.
        ''' </summary>
        Public IsActive() As Boolean 'active per stage
        ''' <summary>
        ''' Centre line of the facing; Ldraw and the two bar lines are all derived from it by
        ''' offsets.
        ''' </summary>
        Public L As ModBorings.SurfaceLine 'element line facing
        Public Ldraw As ModBorings.SurfaceLine 'drawing purposes
        Public RtopL As ModBorings.SurfaceLine 'drawing purposes
        Public RbotL As ModBorings.SurfaceLine 'drawing purposes
        Public IncludeInShearCap() As Boolean
        Public ReferenceRight As Boolean
        Public Type As Integer
        Public ActivationType As Integer
        Public CustomEL() As Double
        Public IsPermanent As Boolean
#Region "Analysis Results"
        Public MmaxXX() As Double ' maximum envelope of moment about LOCAL X-AXES
        Public MmaxYY() As Double 'maximum envelope of moment about LOCAL Y-AXES
        Public VmaxXX() As Double ' maximum envelope of SHEAR Alon llocal x axes
        Public VmaxYY() As Double 'maximum envelope of SHEAR Alon llocal y axes

        Public MmaxXXlocal As Double 'maximum envelope of moment about LOCAL X-AXES
        Public MmaxYYlocal As Double  'maximum envelope of moment about LOCAL Y-AXES
        Public VmaxXXlocal As Double  ' maximum envelope of SHEAR Alon llocal x axes
        Public VmaxYYlocal As Double  'maximum envelope of SHEAR Alon llocal y axes

        Public MmaxXXglobal As Double  'maximum envelope of moment about LOCAL X-AXES
        Public MmaxYYglobal As Double  'maximum envelope of moment about LOCAL Y-AXES
        Public VmaxXXglobal As Double  'maximum envelope of SHEAR Alon llocal x axes
        Public VmaxYYglobal As Double  'maximum envelope of SHEAR Alon llocal y axes

        Public FS_STR() As Double  'max stress- maximum axial loads in a stage

        Public MyTopLoads() As BeamLoad
        Public MyBotLoads() As BeamLoad

        Public BM_CheckXX() As Concrete_Check ' concrete check per stage
        Public BM_CheckYY() As Concrete_Check
        Public BM_CheckXXmax As Concrete_Check
        Public BM_CheckYYmax As Concrete_Check
        Public BM_CheckXXGlobal As Concrete_Check
        Public BM_CheckYYglobal As Concrete_Check

        Public BM_Check() As Concrete_Check ' concrete check per stage
        Public BM_CheckMax As Concrete_Check
        Public BM_CheckGlobal As Concrete_Check
#End Region
#Region "Nail Analysis"

        Public Sh() As Double

        Public Sv() As Double

        ''' <summary>
        ''' The per-nail arrays below are sized (nail upper bound, stage count) by ResetResults and
        ''' are set to Nothing when the section has no nails.
        ''' </summary>
        Public Inail(,) As Boolean ' active nail %(2,N)

        Public ShALL(,) As Double

        Public SvALL(,) As Double
        Public NailsIntersects(,) As Boolean
        Public FnailInt(,) As Double
        Public FnailNormal(,) As Double
        Public PaNail(,) As Double
        Public CF(,) As Double
        Public MHmaxSpan(,) As Double
        Public MHmaxNail(,) As Double
        Public MVmaxSpan(,) As Double
        Public MVmaxNail(,) As Double

        Public VshearH(,) As Double
        Public VshearV(,) As Double
        Public MyAngV(,) As Double
#End Region

        Public res As New WallResults
        Public DetectPath As DetectionPath

        ''' <summary>
        ''' ResetStages(nST) gives an upper bound of nST, so a facing created with 0 holds one
        ''' stage.
        ''' </summary>
        Public Sub New(ByVal nST As Integer)
            ResetStages(nST)

            L = New ModBorings.SurfaceLine
            Ldraw = New ModBorings.SurfaceLine
            RbotL = New ModBorings.SurfaceLine
            RtopL = New ModBorings.SurfaceLine
        End Sub
        ''' <summary>
        ''' ReDim Preserve keeps existing stage values; added stages start as False or 0, and
        ''' shrinking drops the trailing stages.
        ''' </summary>
        Public Sub ResetStages(ByRef nST As Integer)
            ReDim Preserve IsActive(nST), IncludeInShearCap(nST), CustomEL(nST)
        End Sub
        ''' <summary>
        ''' Builds L from the point arrays and orders it so the higher end comes first. Stages
        ''' before nAct become inactive and stages from nAct onward active, and every stage's
        ''' CustomEL is set to the elevation of the last point of L.
        ''' </summary>
        Public Sub GenerateFromLine(ByRef X() As Double, ByRef Y() As Double, ByRef nAct As Integer, ByRef P3 As Project3D_Deep)
            L.GenerateFromXYvalues(X, Y, False, 0, 0)
            ' Reversal happens when the input's first Y is lower than its last, so after this
            ' L.PT(nFIN) is the lower end.
            If Y(0) < Y(Y.GetUpperBound(0)) Then
                Array.Reverse(L.PT)
            End If

            Dim nFIN = L.PT.GetUpperBound(0)
            ' nAct must not exceed the stage upper bound or this loop indexes past the arrays.
            For n = 0 To nAct
                IsActive(n) = False
                CustomEL(n) = L.PT(nFIN).Y
            Next
            ' This loop starts at nAct again and overwrites that stage to True. With nAct=2 and
            ' five stages, stages 0 and 1 are inactive and stages 2 to 4 are active.
            For n = nAct To IsActive.GetUpperBound(0)
                IsActive(n) = True
                CustomEL(n) = L.PT(nFIN).Y
            Next

            GenerateDrawingLine(P3)
        End Sub
        ''' <summary>
        ''' The outline is L offset sideways by the slab thickness H, in drawing units through
        ''' ConvDX. L must already be generated.
        ''' </summary>
        Public Sub GenerateDrawingLine(ByRef P3 As Project3D_Deep)
            Dim DX = P3.Slabs(SlabIndex).H * P3.GeneralInfo.ConvDX
            ' ReferenceRight flips the offset sign so the thickness falls on the other side of L.
            If ReferenceRight Then DX *= -1
            L.Offset_PathXYandJoin(L.PT, Ldraw.PT, DX, True)
            GenerateReinforcementLines(P3)
        End Sub
        ''' <summary>
        ''' Only the first top and bottom reinforcement layers are used. The top bar line sits H
        ''' minus the top cover from L, and the bottom bar line sits at the bottom cover.
        ''' </summary>
        Public Sub GenerateReinforcementLines(ByRef P3 As Project3D_Deep)

            'generate detailing lines
            Dim Dtop = (P3.Slabs(SlabIndex).H - P3.Slabs(SlabIndex).RStop(0).C) * P3.GeneralInfo.ConvDX
            ' Example: H=0.3, top cover 0.05 and bottom cover 0.05 give Dtop=0.25 and Dbot=0.05
            ' before ConvDX scaling.
            Dim Dbot = P3.Slabs(SlabIndex).RSbot(0).C * P3.GeneralInfo.ConvDX
            If ReferenceRight Then
                Dtop *= -1
                Dbot *= -1
            End If
            RtopL.Offset_PathXY(L.PT, RtopL.PT, Dtop, True)
            RbotL.Offset_PathXY(L.PT, RbotL.PT, Dbot, True)

        End Sub
        ''' <summary>
        ''' Paints the facing for stage MyN. Inactive stages get only a grey dashed outline. Active
        ''' stages can be filled with the slab colour or a check-ratio colour, and their bar lines
        ''' are drawn when wide enough to see.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef P3 As Project3D_Deep)

            ' Any run-time error jumps straight to L0, so drawing stops but the path, pen and
            ' brush are still disposed.
            On Error GoTo L0
            Dim bc As SolidBrush = New SolidBrush(P3.Slabs(SlabIndex).MyColor)
            Dim pn As Pen = New Pen(Color.Black)

            If IsActive(MyN) = False Then
                pn.Color = Color.Gray
                pn.DashStyle = Drawing2D.DashStyle.Dash
                ' Skips all colour selection, since inactive facings are not filled.
                GoTo Draw0

            Else
                'fill color if transparent
                If ShowTransparentB Then
                    ' Only the alpha changes; the slab colour's RGB is kept.
                    bc.Color = Color.FromArgb(TranLevel, bc.Color.R, bc.Color.G, bc.Color.B)
                End If


                'get color from check level for concrete stage
                Dim CheckValue As Double
                ' Later checks override earlier ones. Shear beats moment, which beats combined,
                ' and within each, the global envelope beats the stage envelope, which beats the
                ' stage value.
                If ShowStressCheckB Then
                    If Show_Ratio_Combined Then
                        ' BM_Check must have been sized by ResetResults and filled for MyN;
                        ' otherwise the error handler ends the drawing.
                        CheckValue = BM_Check(MyN).StressCheck
                        If Show_Envelopes Then
                            CheckValue = BM_CheckMax.StressCheck
                        End If
                        If Show_GlobalEnvelopes Then
                            CheckValue = BM_CheckGlobal.StressCheck
                        End If
                        Dim MyTXT = "RATM+V= " & Math.Round(CheckValue, 3)
                        bc.Color = interpolatedColor(CheckValue)
                    End If
                    If Show_Ratio_Moment Then
                        CheckValue = BM_Check(MyN).StressCheckM
                        If Show_Envelopes Then
                            CheckValue = BM_CheckMax.StressCheckM
                        End If
                        If Show_GlobalEnvelopes Then
                            CheckValue = BM_CheckGlobal.StressCheckM
                        End If
                        Dim MyTXT = "RATM= " & Math.Round(CheckValue, 3)
                        bc.Color = interpolatedColor(CheckValue)
                    End If
                    If Show_Ratio_Shear Then
                        CheckValue = BM_Check(MyN).StressCheckV
                        If Show_Envelopes Then
                            CheckValue = BM_CheckMax.StressCheckV
                        End If
                        If Show_GlobalEnvelopes Then
                            CheckValue = BM_CheckGlobal.StressCheckV
                        End If
                        Dim MyTXT = "RATV= " & Math.Round(CheckValue, 3)
                        bc.Color = interpolatedColor(CheckValue)
                    End If
                End If
            End If
Draw0:


            Dim CS As Point
            Dim ce As Point
            Dim grp As New System.Drawing.Drawing2D.GraphicsPath
            With L.PT
                ' The outline follows the points of Ldraw even though the With block names L.PT.
                Dim InumL = Ldraw.PT.GetUpperBound(0)
                CS.X = Xo + (Ldraw.PT(0).X - MyG.Xmin) * MyG.ScaleX
                CS.Y = Yo + (MyG.Ymax - Ldraw.PT(0).Y) * MyG.ScaleY

                For i = 1 To InumL
                    ce.X = Xo + (Ldraw.PT(i).X - MyG.Xmin) * MyG.ScaleX
                    ce.Y = Yo + (MyG.Ymax - Ldraw.PT(i).Y) * MyG.ScaleY
                    'linea
                    grp.AddLine(CS.X, CS.Y, ce.X, ce.Y)

                    CS = ce
                Next
                ' Closing the figure joins the last Ldraw point back to the first, so the offset
                ' outline forms one closed shape for FillPath.
                grp.CloseFigure()
            End With

            'field

            If ShowTransparentB Then
                ' Filling happens only in transparent mode; otherwise an active facing shows just
                ' its outline and bars.
                If IsActive(MyN) = True Then
                    g.FillPath(bc, grp)
                End If
            End If


            If IsActive(MyN) = True Then
                Dim rdia As Double = P3.Slabs(SlabIndex).RSbot(0).R.D
                Dim pn1 As Pen
                pn1 = New Pen(Color.Black)
                Dim grp1 As New System.Drawing.Drawing2D.GraphicsPath
                ' The bar diameter is divided by ConvLD and scaled by ScaleY to get pixels. D=16,
                ' ConvLD=1000 and ScaleY=50 give 0.8 px, which is drawn with width Max(0.8,1)=1.
                rdia = rdia * MyG.ScaleY / P3.GeneralInfo.ConvLD
                ' Bars thinner than half a pixel on screen are skipped entirely.
                If rdia >= 0.5 Then
                    pn1.Width = Max(rdia, 1)
                    With RbotL.PT
                        Dim InumL = RbotL.PT.GetUpperBound(0)
                        CS.X = Xo + (RbotL.PT(0).X - MyG.Xmin) * MyG.ScaleX
                        CS.Y = Yo + (MyG.Ymax - RbotL.PT(0).Y) * MyG.ScaleY
                        For i = 1 To InumL
                            ce.X = Xo + (RbotL.PT(i).X - MyG.Xmin) * MyG.ScaleX
                            ce.Y = Yo + (MyG.Ymax - RbotL.PT(i).Y) * MyG.ScaleY
                            'linea
                            grp1.AddLine(CS.X, CS.Y, ce.X, ce.Y)
                            CS = ce
                        Next
                    End With

                    g.DrawPath(pn1, grp1)
                End If


                ' The path is cleared so the top-bar draw does not repaint the bottom bar.
                grp1.Reset()
                rdia = P3.Slabs(SlabIndex).RStop(0).R.D
                rdia = rdia * MyG.ScaleY / P3.GeneralInfo.ConvLD
                If rdia >= 0.5 Then
                    pn1.Width = Max(rdia, 1)
                    With RtopL.PT
                        Dim InumL = RtopL.PT.GetUpperBound(0)
                        CS.X = Xo + (RtopL.PT(0).X - MyG.Xmin) * MyG.ScaleX
                        CS.Y = Yo + (MyG.Ymax - RtopL.PT(0).Y) * MyG.ScaleY
                        For i = 1 To InumL
                            ce.X = Xo + (RtopL.PT(i).X - MyG.Xmin) * MyG.ScaleX
                            ce.Y = Yo + (MyG.Ymax - RtopL.PT(i).Y) * MyG.ScaleY
                            'linea
                            grp1.AddLine(CS.X, CS.Y, ce.X, ce.Y)
                            CS = ce
                        Next
                    End With

                    g.DrawPath(pn1, grp1)
                End If

            End If

            ' The outline is drawn last so it sits over the fill and the bars.
            g.DrawPath(pn, grp)


L0:
            If grp IsNot Nothing Then grp.Dispose()
            If pn IsNot Nothing Then pn.Dispose()
            If bc IsNot Nothing Then bc.Dispose()
        End Sub
        ''' <summary>
        ''' Reallocates every result array without Preserve, so earlier results are discarded. Stage
        ''' arrays get upper bound nST, and per-nail arrays get (nail count − 1, nST).
        ''' </summary>
        Public Sub ResetResults(ByRef DS As DesignSection)
            Dim UBn = DS.SoilNails.Count - 1
            Dim nST = DS.GetNumberOfStages
            ReDim Sh(nST), Sv(nST), MmaxXX(nST), MmaxYY(nST), VmaxXX(nST), VmaxYY(nST), BM_CheckXX(nST), BM_Check(nST), BM_CheckYY(nST), MyBotLoads(nST), MyTopLoads(nST), FS_STR(nST)

            ' With no nails UBn is -1, so the per-nail arrays are set to Nothing instead, and
            ' readers must check for Nothing.
            If UBn >= 0 Then
                ReDim ShALL(UBn, nST), SvALL(UBn, nST), Inail(UBn, nST), NailsIntersects(UBn, nST), FnailInt(UBn, nST),
                MHmaxNail(UBn, nST), MHmaxSpan(UBn, nST), MVmaxNail(UBn, nST), MVmaxSpan(UBn, nST), VshearH(UBn, nST), VshearV(UBn, nST), FnailNormal(UBn, nST), PaNail(UBn, nST), CF(UBn, nST), MyAngV(UBn, nST)

            Else
                Inail = Nothing
                ShALL = Nothing
                SvALL = Nothing
                NailsIntersects = Nothing
                FnailInt = Nothing
                MHmaxNail = Nothing
                MHmaxSpan = Nothing
                MVmaxNail = Nothing
                MVmaxSpan = Nothing
                VshearH = Nothing
                VshearV = Nothing
                FnailNormal = Nothing
                PaNail = Nothing
                CF = Nothing
                MyAngV = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Copies identity, geometry and per-stage settings from S1 into S2, creating any missing
        ''' target lines first. Analysis results are not copied here.
        ''' </summary>
        Public Sub Copy(ByVal S1 As SoilNailFacing, ByRef S2 As SoilNailFacing, ByRef OptionCopyResults As Boolean)

            S2.Name = S1.Name
            S2.SlabIndex = S1.SlabIndex

            If S2.L Is Nothing Then S2.L = New ModBorings.SurfaceLine
            S1.L.Copy(S1.L, S2.L)
            If S2.Ldraw Is Nothing Then S2.Ldraw = New ModBorings.SurfaceLine
            S1.Ldraw.Copy(S1.Ldraw, S2.Ldraw)
            If S2.RbotL Is Nothing Then S2.RbotL = New ModBorings.SurfaceLine
            S1.RbotL.Copy(S1.RbotL, S2.RbotL)

            If S2.RtopL Is Nothing Then S2.RtopL = New ModBorings.SurfaceLine
            S1.RtopL.Copy(S1.RtopL, S2.RtopL)

            ' Arrays are reference types, so this assignment points S2 at S1's array before
            ' Array_Copy runs.
            S2.IncludeInShearCap = S1.IncludeInShearCap
            S2.ReferenceRight = S1.ReferenceRight
            S2.Type = S1.Type
            S2.ActivationType = S1.ActivationType
            S2.IsPermanent = S1.IsPermanent
            Array_Copy(S1.IsActive, S2.IsActive, -1)
            Array_Copy(S1.CustomEL, S2.CustomEL, -1)
            Array_Copy(S1.IncludeInShearCap, S2.IncludeInShearCap, -1)

        End Sub
        ''' <summary>
        ''' Layout: a name line, then a line with SlabIndex, ReferenceRight, Type, ActivationType
        ''' and IsPermanent, then the stage upper bound, then one line per stage, then L and Ldraw.
        ''' The bar lines are not written and come from GenerateReinforcementLines.
        ''' </summary>
        Public Overloads Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim outs As String = Nothing

            outs &= Name & vbCrLf
            outs &= SlabIndex & DIVS
            outs &= ReferenceRight & DIVS
            outs &= Type & DIVS
            outs &= ActivationType & DIVS
            outs &= IsPermanent & vbCrLf
            outs &= IsActive.GetUpperBound(0) & vbCrLf
            For i = 0 To IsActive.GetUpperBound(0)
                outs &= IsActive(i) & DIVS & IncludeInShearCap(i) & DIVS & CustomEL(i) & vbCrLf
            Next
            outs &= L.ToString(DIVS, MyVER)
            outs &= Ldraw.ToString(DIVS, MyVER)


            Return outs
        End Function
        ''' <summary>
        ''' Reads fields in exactly the order ToString writes them, with n as the running read
        ''' position in e. The stored upper bound sizes the stage arrays through ResetStages before
        ''' the stage lines are read.
        ''' </summary>
        Public Overloads Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer)
            Dim kStage As Integer
            Name = GetTextToCharNew(e, n)
            SlabIndex = CInt(GetTextToCharNew(e, n, DIVS, True))
            ReferenceRight = GetTextToCharNew(e, n, DIVS, True)
            Type = GetTextToCharNew(e, n, DIVS, True)
            ActivationType = GetTextToCharNew(e, n, DIVS, True)
            IsPermanent = GetTextToCharNew(e, n)
            kStage = GetTextToCharNew(e, n)

            ResetStages(kStage)
            For i = 0 To IsActive.GetUpperBound(0)
                IsActive(i) = GetTextToCharNew(e, n, DIVS, True)
                IncludeInShearCap(i) = GetTextToCharNew(e, n, DIVS, True)
                CustomEL(i) = GetTextToCharNew(e, n)
            Next

            L = New ModBorings.SurfaceLine
            Ldraw = New ModBorings.SurfaceLine
            L.FromString(e, DIVS, n, MyVER)
            Ldraw.FromString(e, DIVS, n, MyVER)

        End Sub
        ''' <summary>
        ''' Copies stage n1's settings into stage n2. The arrays first grow to the larger index when
        ''' either index is past the end, and the values of a stage that did not exist come through
        ''' as defaults.
        ''' </summary>
        Public Sub CopyStage(ByRef n1 As Integer, ByRef n2 As Integer, ByVal OptionCopyResults As Boolean)

            If n1 > IsActive.GetUpperBound(0) Or n2 > IsActive.GetUpperBound(0) Then
                Dim ubn As Integer = Math.Max(n1, n2)


                ReDim Preserve CustomEL(ubn), IsActive(ubn), IncludeInShearCap(ubn)
            End If
            CustomEL(n2) = CustomEL(n1)
            IsActive(n2) = IsActive(n1)
            IncludeInShearCap(n2) = IncludeInShearCap(n1)
        End Sub
        ''' <summary>
        ''' Appends one stage that duplicates the current last stage.
        ''' </summary>
        Public Sub AddStage()
            Dim uBn = IsActive.GetUpperBound(0)
            ResetStages(uBn + 1)
            CopyStage(uBn, uBn + 1, False)

        End Sub
        Public Sub DeleteStage(ByRef MyN As Integer)
            ' At least one stage is always kept, so deleting the only stage does nothing.
            If IsActive.GetUpperBound(0) = 0 Then Exit Sub

            Array_RemoveItem(IsActive, MyN)
            Array_RemoveItem(IncludeInShearCap, MyN)
            Array_RemoveItem(CustomEL, MyN)

        End Sub
        Public Shared Sub AddStage(ByRef S As List(Of SoilNailFacing))
            For Each ss In S
                ss.AddStage()
            Next

        End Sub
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef S As List(Of SoilNailFacing))
            ' An error in one facing is skipped and the loop continues with the rest.
            On Error Resume Next
            For Each Ss In S
                Ss.DeleteStage(MyN)
            Next
        End Sub
        ''' <summary>
        ''' Adds a duplicate of stage MyN right after it. Three stages [a,b,c] with MyN=0 become
        ''' [a,b,c,c] after AddStage, then [a,b,b,c] and [a,a,b,c] after the downward shifts.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer)
            Dim uBN = IsActive.GetUpperBound(0)
            AddStage()
            For n = uBN To MyN + 1 Step -1
                CopyStage(n - 1, n, False)
            Next
        End Sub
        ''' <summary>
        ''' Rebuilds F2 as copies of F1, each starting from a one-stage facing that Copy then fills.
        ''' On any exception it returns quietly, leaving F2 holding only the facings copied so far.
        ''' </summary>
        Public Sub Copy(ByRef F1 As List(Of SoilNailFacing), ByRef F2 As List(Of SoilNailFacing))
            Try

                F2.Clear()
                If F1.Count = 0 Then Exit Sub
                For i = 0 To F1.Count - 1
                    F2.Add(New SoilNailFacing(0))
                    Copy(F1(i), F2(i), False)
                Next
            Catch ex As Exception
                Exit Sub
            End Try
        End Sub
    End Class
#End Region

End Module

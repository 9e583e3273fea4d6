' Works out, for each node of a wale segment, the unbraced lengths and the added moments from
' strut weight on wale extensions. It then checks each node's moment, moment–axial and shear
' demand against the capacities of a reinforced concrete section, and draws point labels, result
' diagrams and point loads. All of these read the shared MyWaler geometry (x, l) and its per-stage
' RES result arrays, indexed by the same node index. GenerateUnbracedLengthsAndIndexes and
' PerformCapacityCheckConcrete both size or fill arrays of length MyWaler.x. The drawing routines
' only read results that are already stored.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing
Imports HelixPile.MOD_ConcreteDetailSection
Imports HelixPile.MOD_DesignSection
Imports MathNet.Numerics

Partial Module MOD_Wales3D
    Partial Public Class WaleSegment

        ''' <summary>
        ''' Gets the support positions along the wale and appends the wale end as a closing support.
        ''' It sorts them, maps each to a node index and drops supports that land on the same node.
        ''' It then gives each node the length of the span it lies in. When the wale has extensions,
        ''' nodes on an extension instead take the extension length. Myy collects simple-span
        ''' moments from half the weight of each strut standing on that extension. Myy is only
        ''' written by adding, so it relies on the ReDim below to start at zero.
        ''' </summary>
        Private Sub GenerateUnbracedLengthsAndIndexes(ByRef LS3() As Double, ByRef typ3() As Integer, ByRef MySD() As Integer, ByRef N_SP() As Integer, ByRef i_SP() As Integer, ByRef nSP As Integer, ByRef MyN As Integer, ByRef MyIndex As Integer, ByRef Lb() As Double, ByRef Lux() As Double, ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerExt As Boolean, ByRef Ly() As Double, ByRef Myy() As Double)
            ReDim LS3(0)
            ReDim typ3(0)
            ReDim MySD(0)
            ReDim N_SP(0)

            ' Entry 0 is seeded as type 2 before positioning fills the arrays. Type 2 is the same
            ' type given to the closing support at the wale end.
            typ3(0) = 2
            Dim ii As Integer
            Dim j As Integer
            Dim k As Integer
            ' L is the last entry of the cumulative length array, i.e. the position of the wale
            ' end. It is passed to positioning and then stored as the final support.
            Dim L As Double = MyWaler.l(MyWaler.l.GetUpperBound(0))
            PositionAllAStrutAnchorWalerExtendedArrays(P3, MyN, LS3, typ3, MySD, MyIndex, N_SP, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt, L)
            ' nSP is the number of entries the positioning call produced. The Preserve resizes
            ' below add one more slot, at index nSP, for the wale end.
            nSP = LS3.GetUpperBound(0) + 1

            ReDim Preserve LS3(nSP)
            ReDim Preserve typ3(nSP)
            ReDim Preserve MySD(nSP)
            ReDim Preserve N_SP(nSP)

            LS3(nSP) = L
            typ3(nSP) = 2

            ReDim i_SP(nSP)
            ' Exchange sort, ascending by position. All four parallel arrays are swapped together
            ' so that each row keeps its position, type, index and number aligned.
            For ii = 0 To LS3.GetUpperBound(0) - 1
                For j = ii + 1 To LS3.GetUpperBound(0)
                    If LS3(j) <= LS3(ii) Then
                        SwapValues(LS3(j), LS3(ii))
                        SwapValues(typ3(j), typ3(ii))
                        SwapValues(MySD(j), MySD(ii))
                        SwapValues(N_SP(j), N_SP(ii))
                    End If
                Next j
            Next ii

            ' Converts each sorted position into the index of the wale node at that position. The
            ' span loop below works in node indexes, not distances.
            For ii = 0 To nSP
                i_SP(ii) = Find_iAtX(LS3(ii))
            Next ii

            ii = nSP
            i_SP(ii) = Find_iAtX(LS3(ii))

            'find each corresponding i_SP
            For ii = 0 To LS3.GetUpperBound(0) - 1
label20:
                For j = ii + 1 To LS3.GetUpperBound(0)
                    If i_SP(ii) = i_SP(j) Then
                        Array_RemoveItem(i_SP, j)
                        Array_RemoveItem(LS3, j)
                        Array_RemoveItem(N_SP, j)
                        Array_RemoveItem(MySD, j)
                        Array_RemoveItem(typ3, j)
                        GoTo label20
                    End If
                Next j
            Next ii
            Dim k1 As Integer
            Dim k2 As Integer
            ' k1 is the last node index. The four output arrays get one entry per node.
            k1 = MyWaler.x.GetUpperBound(0)
            k2 = i_SP.GetUpperBound(0)
            j = 1
            ReDim Lb(k1)
            ReDim Lux(k1)
            ReDim Ly(k1)
            ReDim Myy(k1)
            ' With at least two supports, j is the current span, running from LS3(j-1) to LS3(j).
            ' A node stays in span j while its index is no greater than i_SP(j), otherwise j moves
            ' forward by one. Clamping j to k2 makes nodes past the last support reuse the last
            ' span. Example: LS3 = {0, 4, 10} and i_SP = {0, 3, 8} give 4 for nodes 0–3 and 6 for
            ' nodes 4–8.
            If LS3.GetUpperBound(0) > 0 Then
                For ii = 0 To k1
                    j = Min(j, k2)
                    If ii <= i_SP(j) Then
                        Lb(ii) = LS3(j) - LS3(j - 1)
                        Lux(ii) = LS3(j) - LS3(j - 1)
                    Else
                        j = j + 1
                        j = Min(j, k2)
                        Lb(ii) = LS3(j) - LS3(j - 1)
                        Lux(ii) = LS3(j) - LS3(j - 1)
                    End If
                    ' Ly starts equal to Lb. It is replaced below by the user value or by an
                    ' extension length where those apply.
                    Ly(ii) = Lb(ii)
                Next ii
            Else 'LS3 has no spring supports
                ' With a single entry there is no interior support, so every node takes the
                ' cumulative length at the last node.
                Dim Lb1 As Double
                Lb1 = MyWaler.l(k1)
                For ii = 0 To k1
                    Lb(ii) = Lb1
                    Lux(ii) = Lb1
                    Ly(ii) = Lb1
                Next ii
            End If

            If VerticalSpacingOption = 1 Then ' User defined 
                For ii = 0 To k1
                    Ly(ii) = VerticalSpacingUser
                Next ii
            End If

            If HasExtensions(P3.WaleSegments) Then
                Dim pp As List(Of NODE)
                Dim ll As List(Of NODE)
                ' pp and ll are the start/end node pairs returned with the flag off and on. Plan
                ' distances between them give the extension lengths.
                pp = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, False)
                ll = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                Dim xe As Double
                If HasExtensionStart(P3.WaleSegments) Then ' Has extension at start 
                    ' The start extension length is the plan distance from ll(0) to pp(0). Nodes
                    ' before index j, the node at that distance, take it as both Lb and Ly.
                    xe = Node_DistancePlan(ll(0), pp(0))
                    j = Find_iAtX(xe)
                    If j > 0 Then
                        For ii = 0 To j - 1
                            Lb(ii) = xe
                            Ly(ii) = xe
                        Next ii

                        If LS3.GetUpperBound(0) >= 0 Then
                            Dim isl As Integer = 0

                            ' Each strut whose node lies inside the start extension adds half its
                            ' weight as a point load on a simple span of length xe. The loop
                            ' begins at node 1, so node 0 gets no moment.
                            For ji = 0 To LS3.GetUpperBound(0)
                                isl = N_SP(ji)
                                If typ3(ji) = 0 Then ' STRUT 
                                    If MyWaler.x(i_SP(ji)) < xe Then
                                        Dim PL As Double
                                        Dim XL As Double
                                        PL = P3.Struts3D(isl).Return_Weight_ForceUnits(P3) * 0.5
                                        XL = MyWaler.x(i_SP(ji))
                                        For ii = 1 To j - 1
                                            Myy(ii) += SimplePointLoadMoment(MyWaler.x(ii), xe, PL, XL)
                                        Next ii
                                    End If
                                End If
                            Next ji
                        End If
                    End If

                End If

                If HasExtensionEnd(P3.WaleSegments) Then ' Has extension at end 
                    ' xe0 is the distance from ll(0) to pp(1), where the end extension starts
                    ' along the wale. It is kept because xe is then reused for the end extension
                    ' length, pp(1) to ll(1).
                    xe = Node_DistancePlan(ll(0), pp(1))
                    Dim xe0 As Double = xe

                    j = Find_iAtX(xe)

                    xe = Node_DistancePlan(pp(1), ll(1))

                    If j > 0 Then
                        ' Nodes after the node at xe0 take the end extension length as Lb and Ly.
                        For ii = j + 1 To MyWaler.x.GetUpperBound(0)
                            Lb(ii) = xe
                            Ly(ii) = xe
                        Next ii

                        If LS3.GetUpperBound(0) >= 0 Then
                            Dim isl As Integer = 0

                            For ji = 0 To LS3.GetUpperBound(0)
                                isl = N_SP(ji)
                                If typ3(ji) = 0 Then ' STRUT 
                                    If MyWaler.x(i_SP(ji)) > xe0 Then
                                        Dim PL As Double
                                        Dim XL As Double
                                        PL = P3.Struts3D(isl).Return_Weight_ForceUnits(P3) * 0.5
                                        ' Strut and node positions are measured from xe0, so
                                        ' SimplePointLoadMoment sees a local span from 0 to xe.
                                        ' The node loop stops one short of the last node, so that
                                        ' node gets no added moment.
                                        XL = MyWaler.x(i_SP(ji)) - xe0
                                        For ii = j + 1 To MyWaler.x.GetUpperBound(0) - 1
                                            Myy(ii) += SimplePointLoadMoment(MyWaler.x(ii) - xe0, xe, PL, XL)
                                        Next ii
                                    End If
                                End If
                            Next ji
                        End If
                    End If
                End If

            End If
        End Sub
        ''' <summary>
        ''' Bending moment at x on a simply supported span of length L carrying point load P at Xp.
        ''' A span with L ≤ 0 returns 0. Left of the load the moment rises linearly. Right of the
        ''' load the formula reduces to P·Xp·(L−x)/L. Example: L = 10, P = 6 and Xp = 4 give 7.2 at
        ''' x = 2, 14.4 at x = 4 and 7.2 at x = 7.
        ''' </summary>
        Public Function SimplePointLoadMoment(ByRef x As Double, ByRef L As Double, ByRef P As Double, ByRef Xp As Double) As Double


            If L <= 0 Then
                SimplePointLoadMoment = 0.0#
            ElseIf x <= Xp Then
                '      /\
                'RDL=P/\/\M
                '______________ 
                ' L\x/(L - Xp)
                '   \/
                ' |   Xp  |
                SimplePointLoadMoment = P * (L - Xp) * x / L
            Else
                '      /\
                'RDL=P/\/\M
                '______________ 
                ' Xp\(L-x)/L
                '   \/         / 
                ' |   Xp  |    (L-Xp)
                SimplePointLoadMoment = P * (L - Xp) * Xp / L * (L - x) / (L - Xp)
            End If

        End Function
        ''' <summary>
        ''' Returns the structural factor of safety for a stage. It starts at 1, and the stage's own
        ''' wall factor applies when its flag is set. When multiple codes or a soil code are in use,
        ''' the temporary code's wall factor replaces it if that code's flag is set. A factor of
        ''' zero or less falls back to 1. The stage index is clamped to the number of stages.
        ''' </summary>
        Public Function GetFS_Structural(ByRef MyN1 As Integer, ByRef DS As DesignSection) As Double
            GetFS_Structural = 1.0#
            Dim j As Integer
            j = System.Math.Min(MyN1, DS.GetNumberOfStages())
            If DS.Staging(0).S(j).UseWallFS = True Then
                GetFS_Structural = DS.Staging(0).S(j).FS_STR_Wall
            End If

            Dim FSWall As Double = 1.0#
            Dim UseWallFS As Boolean
            If DS.Staging(0).S(j).UseMultipleCodes = True Or DS.Staging(0).S(j).SoilCode_Use = True Then
                Dim TempSoilCode As New General_SoilCode
                Reset_SoilCode(TempSoilCode)
                DS.Return_TempUserCode(j, DS.Return_CurrentUserSoilCode, TempSoilCode)
                UseWallFS = TempSoilCode.S(0).UseWallFS
                FSWall = TempSoilCode.S(0).F_Wall
                If FSWall <= 0 Then FSWall = 1.0#
            End If
            If UseWallFS = True Then
                GetFS_Structural = FSWall
            End If

        End Function
        ''' <summary>
        ''' Builds the concrete section for this WaleSection from the material tables and its
        ''' envelope. It then fills, per node, the stress ratios and the capacities divided by the
        ''' safety factor in MyWaler.RES(MyN). If the code is neither ACI nor EC2, SelectedCode
        ''' keeps its default of 0.
        ''' </summary>
        Public Sub PerformCapacityCheckConcrete(ByVal MyN As Integer, ByRef WSEC As WaleSection, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef DS As DesignSection, ByRef CC As ConcreteCode, ByRef FSinit As Double)
            'this is used for each WaleSection
            Dim i As Integer
            Dim FsW As Double
            FsW = FSinit
            'Set the rcsolverwater as required
            Dim mRCs As New RCsolver
            Dim w As Integer ' Define the counter
            Dim myCC As Integer
            myCC = DS.ConcCodeIndex
            Dim SelectedCode As Integer
            If CC.IsACI Then
                SelectedCode = CodeSelection.ACI_318_14
            ElseIf CC.IsEC2 Then
                SelectedCode = CodeSelection.EC2
            End If
            mRCs.Code_Selected = SelectedCode
            mRCs.CurrentConcreteCode = myCC       'Set the current code.
            Dim ND As Integer
            ND = MyWaler.x.GetUpperBound(0)
            Dim ss As Double
            Dim MR As ConcreteSection
            MR = New ConcreteSection(0)
            'Calculate a design for the waler assuming the waler section selected.

            Dim MyCo As Double
            MyCo = GFRP_DesignCode.Return_PHI_MAT(True, False)
            ' Material strengths are copied into WSEC.SL, with design values set equal to the
            ' characteristic ones. WSEC.SL is then copied into MR, which every capacity call below
            ' uses.
            WSEC.SL.ConcMatIndex = WSEC.ConcMatIndex
            WSEC.SL.E = MCONC(WSEC.ConcMatIndex).E
            WSEC.SL.Fc = MCONC(WSEC.ConcMatIndex).Fc
            WSEC.SL.Fy = MREB(WSEC.RebarMatIndex).Fb
            WSEC.SL.Fcd = WSEC.SL.Fc
            WSEC.SL.Fyd = WSEC.SL.Fy
            WSEC.SL.RebarMatIndex = WSEC.RebarMatIndex
            WSEC.SL.Copy(MR)
            ' A GFRP section uses a factor of 1 in place of the incoming one.
            If WSEC.SL.UseGFRP Then FsW = 1.0#

            Dim MyConc As New ConcreteDetailedSection 'RCsectionDetailed
            MyConc.SetFromConcreteSection(MR, ss, True, True, True, 0, True, 1, MCONC, MREB, DS.ProjectInfo)
            MyConc.GenerateEnvelope(MREB, MCONC, MR, ConcreteCodes(myCC), MyCo, DS.ProjectInfo, False, False, 0.0#)
            ' The envelope built on the detailed section is copied back into MR, so MR's
            ' allowable-moment lookups use it.
            Array_Copy(MyConc.Menv, MR.Menv, -1)
            Array_Copy(MyConc.Nenv, MR.Nenv, -1)
            ss = 0.0#
            Dim MaxEcomb As Double, MaxEcombVertDist As Double

            ' These are the zero-axial allowable moments, found at axial value ss = 0. They are
            ' the baseline for every node.
            DetermineAllowableMomentsFromEnvelope(MR, MaxEcombVertDist, MaxEcomb, ss, True)

            Dim MyR As MyXML_Result
            MyR = New MyXML_Result
            Dim bDoubleReinforcement As Boolean = False
            Dim bretTMIN As Boolean = True
            Dim bConsiderTminInMaxMinPuSoExac As Boolean = True

            Dim MyF As BeamLoad
            Dim PhiV As Double, bConsiderTorsion As Boolean

            Dim Mu As Double, PU As Double, MN As Double, Fi As Double
            Dim KcapP As Double, KcapN As Double

            'Do Moments ---- Calculate the capacity of the walers 

            For i = 0 To ND
                ' Mu and MN are reset at each node because the axial branch below overwrites them
                ' with the capacities for that node's axial load.
                Mu = Abs(MaxEcomb)
                MN = Abs(MaxEcombVertDist)

                MyWaler.RES(MyN).StressCheckM(i) = WALL_STR_CHECK(MyWaler.RES(MyN).MI(i), Mu, MN, FsW)

                MyWaler.RES(MyN).StressCheck(i) = MyWaler.RES(MyN).StressCheckM(i)
                ' Only nodes with a nonzero end axial PJ get the extra check. It uses allowable
                ' moments at that axial load and the ratio of the factored (M, P) vector length to
                ' the capacity vector length. The larger of the moment ratio and the interaction
                ' ratio is kept.
                If MyWaler.RES(MyN).PJ(i) <> 0.0# Then
                    DetermineAllowableMomentsFromEnvelope(MR, MN, Mu, MyWaler.RES(MyN).PJ(i), True)
                    Dim StressCheckM As Double
                    StressCheckM = WALL_STR_CHECK(MyWaler.RES(MyN).MI(i), Mu, MN, FsW)
                    MyWaler.RES(MyN).StressCheckM(i) = StressCheckM
                    MR.DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(MR, PU, PhiV, KcapP, KcapN, MyWaler.RES(MyN).MI(i), MyWaler.RES(MyN).PJ(i), False)
                    Dim StressCheckMP As Double
                    Try
                        StressCheckMP = FsW * Sqrt((MyWaler.RES(MyN).MI(i)) ^ 2 + (MyWaler.RES(MyN).PJ(i)) ^ 2) / Sqrt(PU ^ 2 + PhiV ^ 2)
                    Catch ex As Exception
                        StressCheckMP = 100 'Exagerate since some error has happend. 
                    End Try
                    MyWaler.RES(MyN).StressCheck(i) = Max(MyWaler.RES(MyN).StressCheckM(i), StressCheckMP)
                End If


                ' The stored moment capacities are divided by the factor. At axial-loaded nodes
                ' they are the axial-adjusted values.
                MyWaler.RES(MyN).McapL(i) = Mu / FsW
                MyWaler.RES(MyN).McapR(i) = MN / FsW
                MyF.Mx = MyWaler.RES(MyN).MI(i)
                MyF.P = MyWaler.RES(MyN).PI(i)
                MyF.Vx = MyWaler.RES(MyN).VI(i)
                ' Both shear capacities are computed with the same load vector, built from MI, PI
                ' and VI.
                MyWaler.RES(MyN).VcapL(i) = mRCs.ConcreteSection_ShearCapacity(MR, CC, MyR, MyF, bDoubleReinforcement, bretTMIN, Fi, bConsiderTminInMaxMinPuSoExac, DS.ProjectInfo, False, MyCo, 0.0#, 0.0#)

                MyF.Mx = MyWaler.RES(MyN).MI(i)
                MyF.P = MyWaler.RES(MyN).PI(i)
                MyF.Vx = MyWaler.RES(MyN).VI(i)
                MyWaler.RES(MyN).VcapR(i) = mRCs.ConcreteSection_ShearCapacity(MR, CC, MyR, MyF, bDoubleReinforcement, bretTMIN, Fi, bConsiderTminInMaxMinPuSoExac, DS.ProjectInfo, False, MyCo, 0.0#, 0.0#)

                Dim VcL As Double, VCr As Double

                ' The ratio is checked at both node ends, VI and VJ, against the two capacities.
                ' The capacities are divided by FsW only after these checks.
                VcL = WALL_STR_CHECK(MyWaler.RES(MyN).VI(i), MyWaler.RES(MyN).VcapL(i), MyWaler.RES(MyN).VcapR(i), FsW)
                VCr = WALL_STR_CHECK(MyWaler.RES(MyN).VJ(i), MyWaler.RES(MyN).VcapL(i), MyWaler.RES(MyN).VcapR(i), FsW)

                MyWaler.RES(MyN).StressCheckV(i) = Max(VcL, VCr)
                MyWaler.RES(MyN).VcapL(i) *= 1.0# / FsW
                MyWaler.RES(MyN).VcapR(i) *= 1.0# / FsW
            Next i
        End Sub

        ''' <summary>
        ''' Runs only when ReverseY is set, with y flipped as Ymax − y. ShowType 0 or 1 draws a mark
        ''' at every point, and ShowType 0 or 2 labels points A, B, C… in red, skipping the last
        ''' point. Labels are nudged along the angle of the line from the last point to the first.
        ''' </summary>
        Public Sub Draw_Waler_Points(ByRef g As Graphics, ByRef R As WalerBeamResults, ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByVal ShowType As Integer)

            Dim RedPen As System.Drawing.Pen
            RedPen = New Pen(Color.Black)
            RedPen.Width = 1

            Dim ii As Integer
            Dim icurr As Integer, Iprev As Integer

            Dim txt As String, Inext As Integer
            Dim MyFont As Font
            MyFont = New Font("Arial", 8, FontStyle.Regular)
            Dim MyBrush As System.Drawing.SolidBrush
            MyBrush = New SolidBrush(Color.Black)
            Dim MyBrush2 As System.Drawing.SolidBrush
            MyBrush2 = New SolidBrush(Color.Black)
            Dim R1 As Double, R2 As Double
            Dim Xp As Integer, Yp As Integer, ax2 As Integer, ay2 As Integer

            Dim sclx As Double, scly As Double
            sclx = MyG.ScaleX
            scly = MyG.ScaleY
            Iprev = R.x.GetUpperBound(0)
            icurr = 0

            R1 = FindAnglefromX(R.x(Iprev), R.y(Iprev), R.x(0), R.y(0))

            If MyG.ReverseY = True Then

                If ShowType = 0 Or ShowType = 1 Then
                    For ii = 0 To Iprev
                        ax2 = Xo + (R.x(ii) - MyG.Xmin) * sclx
                        ay2 = Yo + (MyG.Ymax - R.y(ii)) * scly
                        DrawSimpleMark(g, ax2, ay2, 1, False, 5)
                    Next ii
                End If
                If ShowType = 0 Or ShowType = 2 Then
                    icurr = R.x.GetUpperBound(0)
                    Inext = R.x.GetUpperBound(0)
                    MyBrush.Color = Color.Red
                    ' The For bound is fixed on entry, so reassigning Iprev inside the loop does
                    ' not change how many labels are drawn.
                    For ii = 0 To Iprev - 1
                        ax2 = Xo + (R.x(ii) - MyG.Xmin) * sclx
                        ay2 = Yo + (MyG.Ymax - R.y(ii)) * scly

                        txt = Chr(65 + ii)
                        Iprev = ii - 1
                        If ii = 0 Then Iprev = Inext
                        If ii = icurr - 1 Then Iprev = 0
                        Xp = ax2 + (5 * Cos(R1)) / 2
                        Yp = ay2 - (10 * Sin(R1)) / 2
                        g.DrawString(txt, MyFont, MyBrush, CSng(Xp), CSng(Yp))
                    Next ii

                End If
            End If
            ' The pen, font and brushes created here are disposed of before returning.
            RedPen.Dispose()
            MyFont.Dispose()
            MyBrush.Dispose()
            MyBrush2.Dispose()
        End Sub

        ''' <summary>
        ''' Each of these wrappers passes one I/J end-value pair from stage MyN, with its rounding
        ''' and unit, to Draw_Along_Points. Only the final flag differs: false for displacements and
        ''' moments, true for shears, axial forces and line loads.
        ''' </summary>
        Public Sub Draw_Waler_Displacements(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As System.Drawing.SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation, ByRef ShowMyMinMax As Boolean)
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, W.RES(MyN).DYI, W.RES(MyN).DYJ, MyI.RoundDX, MyI.UnitD, False, ShowMyMinMax)
        End Sub
        Public Sub Draw_Waler_Moments(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As System.Drawing.SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation, ByRef ShowMyMinMax As Boolean)
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, W.RES(MyN).MI, W.RES(MyN).MJ, MyI.RoundF, MyI.UnitM, False, ShowMyMinMax)
        End Sub
        Public Sub Draw_Waler_Shears(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As System.Drawing.SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation, ByRef ShowMyMinMax As Boolean)
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, W.RES(MyN).VI, W.RES(MyN).VJ, MyI.RoundF, MyI.UnitF, True, ShowMyMinMax)
        End Sub
        Public Sub Draw_Waler_Axial(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As System.Drawing.SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation, ByRef ShowMyMinMax As Boolean)
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, W.RES(MyN).PI, W.RES(MyN).PJ, MyI.RoundF, MyI.UnitF, True, ShowMyMinMax)
        End Sub
        Public Sub Draw_Waler_LineLoad(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As System.Drawing.SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation, ByRef ShowMyMinMax As Boolean)
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, Pens.Black, Offset, W.RES(MyN).wi, W.RES(MyN).wj, MyI.RoundF, MyI.UnitWL, True, ShowMyMinMax)
        End Sub

        ''' <summary>
        ''' Loads come from MyWaler.RES(MyN).QL, while positions come from W. Each load is drawn
        ''' along the normal to the line from the last point to the first, with the start point
        ''' moved by Offset along that normal. The leader length is the load times SCLDraw, labelled
        ''' with the rounded load value. Any exception is swallowed so drawing can carry on, and the
        ''' font, brush and path are still disposed of afterwards.
        ''' </summary>
        Public Sub Draw_Waler_PointLoads(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyPEN As Pen, ByRef Offset As Double, ByRef MyI As ProjectInformation)
            Dim i As Integer, j As Integer, Xp As Double, Yp As Double, rmag As Double
            Dim MyFont As New Font("Arial", 6, FontStyle.Regular)
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim sclx As Double, scly As Double
            sclx = MyG.ScaleX
            scly = MyG.ScaleY
            Dim P1 As New System.Drawing.Drawing2D.GraphicsPath
            Try
                'Plot Load vectors Qy and Qx
                j = MyWaler.RES(MyN).QL.GetUpperBound(0)
                Dim R1 As Double
                R1 = FindAnglefromX(W.x(j), W.y(j), W.x(0), W.y(0))
                R1 += PI / 2
                For i = 0 To j

                    If MyWaler.RES(MyN).QL(i) <> 0.0# Then ' Loads are always vertical
                        Yp = Yo + ((MyG.Ymax - W.y(i)) * scly) + Offset * Sin(R1) * scly
                        Xp = Xo + (W.x(i) - MyG.Xmin) * sclx - Offset * Cos(R1) * sclx
                        rmag = MyWaler.RES(MyN).QL(i) * SCLDraw
                        DrawLeaderTo(g, Xp, Yp, rmag, R1, 10, 0, CStr(Round(MyWaler.RES(MyN).QL(i), MyI.RoundF)), MyPEN, MyFont, 5)
                    End If
                Next i
            Catch ex As Exception

            End Try
            MyFont.Dispose()
            MyBrush.Dispose()
            P1.Dispose()
        End Sub

    End Class


End Module

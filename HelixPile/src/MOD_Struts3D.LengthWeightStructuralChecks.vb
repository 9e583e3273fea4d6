' Works out the geometry, weight and per-stage design results for one strut in the 3D model, and
' stores them on the strut and its MySupport record. Ends that sit on wales are moved along the
' wale by the stored offset and then measured to give net lengths. Weights multiply a length by a
' per-length weight; StrutSectionType picks the section list and SP_Index picks the entry in it.
' PerformStructuralChecks sends each active stage to the support's strut checks and writes an XML
' result per stage. SetMaxMinStressChecks then reduces the per-stage StressCheck arrays to maxima
' and a governing stage, which the colour methods read. Stage arrays are sized from IsActive's
' upper bound, and stage numbers are clamped to that bound or to the design section's stage count
' before indexing.
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization
Imports System.Drawing.Drawing2D
Imports DeepExCloud
Imports HelixPile.MOD_Strutting
Imports Newtonsoft.Json

Partial Module MOD_Struts3D

    Partial Public Class Strut3DD



        ''' <summary>
        ''' Returns a node on wale W at the strut's offset along it, for the first strut end
        ''' (OptStartPT True) or the second. When the matching UseWaleN flag is off, the node keeps
        ''' its new default values and only Z is set.
        ''' </summary>
        Public Function GetBaseNodeAtWaler(ByRef W As MOD_Wales3D.WaleSegment,
                                       ByVal OptStartPT As Boolean,
                                       ByRef NN As List(Of NODE),
                                       ByRef NV As List(Of NODE_VAR),
                                       ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter),
                                       ByRef WLS As List(Of MOD_Wales3D.WaleSegment)) As NODE

            Dim Lw1 As Double = W.ReturnLength(NN, NV, WP, WLS, False)
            Dim NS As New NODE(False)
            Dim OFF1 As Double
            Dim NN1 As List(Of NODE) = W.GetStartEndNodes(NN, NV, WP, WLS, False)
            Dim iii As Integer

            If OptStartPT Then
                If Me.UseWaleN1 Then
                    iii = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                    ' The offset is measured from whichever wale end the strut node is. If that is
                    ' not the segment's start node, it is converted to a distance from the start:
                    ' with Lw1 = 10 and OFFset1 = 3, OFF1 becomes 7.
                    If Me.N1 = iii Then
                        OFF1 = Me.OFFset1
                    Else
                        OFF1 = Lw1 - Me.OFFset1
                    End If
                    Call Find_NodeBetweenNodes(NN1(0), NN1(1), OFF1, NS, False)
                End If
            Else
                ' Same rule for the second end, using N2 and OFFset2.
                If Me.UseWaleN2 Then
                    iii = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                    If Me.N2 = iii Then
                        OFF1 = Me.OFFset2
                    Else
                        OFF1 = Lw1 - Me.OFFset2
                    End If
                    Call Find_NodeBetweenNodes(NN1(0), NN1(1), OFF1, NS, False)
                End If
            End If
            ' The elevation always comes from the wale, even when no offset was applied.
            NS.Z = W.Z
            Return NS
        End Function


        ''' <summary>
        ''' ReDim without Preserve clears the moment and end-force arrays and gives each nST + 1
        ''' entries, indices 0 to nST; call it before refilling stage results.
        ''' </summary>
        Public Sub Reset_Support_Results(ByVal nST As Integer)

            Call Redim_Support_Nstages(Me.MySupport, nST, 0)
            ReDim MySupport.M(nST)
            ReDim MySupport.FxEND(nST)
            ReDim MySupport.FxST(nST)

        End Sub
        ''' <summary>
        ''' Builds the per-stage axial envelope Fx from the two end forces. It needs Fx, FxST and
        ''' FxEND to hold at least as many entries as IsActive.
        ''' </summary>
        Public Sub Pass_Fx_AndMaxMinVals(Optional ByVal PassToEndReactions As Boolean = False)

            Dim ST, Nr As Integer
            Nr = Me.IsActive.GetUpperBound(0)
            For ST = 0 To Nr
                ' The larger magnitude wins, so Fx is never negative: FxST = -120 and FxEND = 95
                ' give Fx = 120.
                Me.MySupport.Fx(ST) = Math.Max(Math.Abs(Me.MySupport.FxST(ST)), Math.Abs(Me.MySupport.FxEND(ST)))
            Next

            ' When requested, both end reactions are overwritten with the positive envelope, and
            ' their signs are lost.
            If PassToEndReactions Then
                For ST = 0 To Nr
                    Me.MySupport.FxST(ST) = Me.MySupport.Fx(ST)
                    Me.MySupport.FxEND(ST) = Me.MySupport.Fx(ST)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Largest Fx over all stages. The running maximum starts at 0, so all-negative values give
        ''' 0. If Fx was never allocated, GetUpperBound throws and On Error jumps to label 1, which
        ''' returns 0. A NaN entry makes Math.Max return NaN, and the result stays NaN.
        ''' </summary>
        Public Function Return_MaxFX() As Double

            Dim N As Integer
            On Error GoTo 1
            Dim max_Fx As Double
            For N = 0 To MySupport.Fx.GetUpperBound(0)
                max_Fx = Math.Max(max_Fx, Me.MySupport.Fx(N))
            Next

1:
            Return max_Fx


        End Function
        ''' <summary>
        ''' Largest single-strut maximum over the list. Nothing gives 0, and a strut whose maximum
        ''' is NaN is skipped so it cannot turn the overall result into NaN.
        ''' </summary>
        Public Shared Function Return_MaxFX(ByRef S3 As List(Of Strut3DD)) As Double

            Dim max_FX, FX As Double
            If S3 Is Nothing Then Return 0
            For I As Integer = 0 To S3.Count - 1
                FX = S3(I).Return_MaxFX
                If Not Double.IsNaN(FX) Then max_FX = Math.Max(max_FX, FX)
            Next

            Return max_FX

        End Function

        ''' <summary>
        ''' Distance between the strut's two ends after each wale-supported end is moved along its
        ''' wale by its offset. Ends without a wale keep their own node position.
        ''' </summary>
        Public Function Return_NetLength(ByRef NN As List(Of NODE),
                                 ByRef MyI As ProjectInformation,
                                 ByRef BETA As Double,
                                 ByRef C_Off As Double,
                                 ByRef AutoC_off As Boolean,
                                 ByRef WLS As List(Of MOD_Wales3D.WaleSegment),
                                 ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

            Dim LspanX, LspanY As Double
            Dim OFFSET0, OFFSET1, Length1, Length2 As Double


            Dim BaseN1, BaseN2, BASE1_1, BASE1_2 As NODE
            BaseN1 = New NODE(False)
            BaseN2 = New NODE(False)
            BASE1_1 = New NODE(False)
            BASE1_2 = New NODE(False)

            Dim iii, jjj As Integer


            ' Any exception, such as an index outside NN or WLS, is swallowed, and the function
            ' then returns 0, the default for Double.
            Try

                Dim SP1 As Integer = Me.SP_Index
                ' Both ends start as copies of the strut's own nodes; only ends with UseWaleN set
                ' are replaced below.
                BaseN1 = NN(Me.N1).Clone(False)
                BaseN2 = NN(Me.N2).Clone(False)
                OFFSET0 = 0.0#
                OFFSET1 = 0.0#

                If Me.UseWaleN1 Then
                    OFFSET0 = Me.OFFset1
                End If

                If Me.UseWaleN2 Then
                    OFFSET1 = Me.OFFset2
                End If


                If Me.UseWaleN1 Then
                    ' For a wale tied to a bracing line, the end nodes come from GetStartEndNodes
                    ' and are ordered so BASE1_1 is the end matching strut node N1. If the list
                    ' does not hold exactly two nodes, BASE1_1 and BASE1_2 keep their current
                    ' values.
                    If WLS(Me.WL1_Index).ConnectToBracingLine Then
                        Dim NSt As List(Of NODE) = WLS(Me.WL1_Index).GetStartEndNodes(NN, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, False)
                        If NSt.Count = 2 Then
                            If Me.N1 = WLS(Me.WL1_Index).N1 Then
                                BASE1_1 = NSt(0).Clone(False)
                                BASE1_2 = NSt(1).Clone(False)
                            Else
                                BASE1_1 = NSt(1).Clone(False)
                                BASE1_2 = NSt(0).Clone(False)
                            End If
                        End If
                    Else
                        ' Otherwise iii is the wale's N1 when strut N1 is that node, and the
                        ' wale's N2 in every other case. BASE1_1 is set to node iii, so the offset
                        ' is measured from it.
                        If Me.N1 = WLS(Me.WL1_Index).N1 Then
                            iii = WLS(Me.WL1_Index).N1
                        Else
                            iii = WLS(Me.WL1_Index).N2
                        End If


                        If iii = WLS(Me.WL1_Index).N1 Then
                            BASE1_1 = NN(WLS(Me.WL1_Index).N1).Clone(False)
                            BASE1_2 = NN(WLS(Me.WL1_Index).N2).Clone(False)
                        Else
                            BASE1_1 = NN(WLS(Me.WL1_Index).N2).Clone(False)
                            BASE1_2 = NN(WLS(Me.WL1_Index).N1).Clone(False)
                        End If
                    End If

                    ' The plan direction is divided by the 3D length, so OFFSET0 is a distance
                    ' along a sloping wale, projected to plan. Example: a wale from (0,0) to
                    ' (10,0), with strut N1 at the wale's N2 and OFFset1 = 4, gives BASE1_1 =
                    ' (10,0), LspanX = -1 and BaseN1.X = 6. A zero-length wale gives NaN
                    ' coordinates rather than an exception.
                    Length1 = Math.Sqrt((BASE1_2.X - BASE1_1.X) ^ 2.0# + (BASE1_2.Y - BASE1_1.Y) ^ 2.0# + (BASE1_2.Z - BASE1_1.Z) ^ 2.0#)
                    LspanX = (BASE1_2.X - BASE1_1.X) / Length1
                    LspanY = (BASE1_2.Y - BASE1_1.Y) / Length1

                    BaseN1.X = BASE1_1.X + OFFSET0 * LspanX
                    BaseN1.Y = BASE1_1.Y + OFFSET0 * LspanY
                    BaseN1.Z = WLS(Me.WL1_Index).Z


                End If

                ' Same placement for the second end, using WL2_Index, N2 and OFFset2; it reuses
                ' the BASE1_* variables.
                If Me.UseWaleN2 Then
                    If WLS(Me.WL2_Index).ConnectToBracingLine Then
                        Dim NSt As List(Of NODE) = WLS(Me.WL2_Index).GetStartEndNodes(NN, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, False)
                        If NSt.Count = 2 Then
                            If Me.N2 = WLS(Me.WL2_Index).N1 Then
                                BASE1_1 = NSt(0).Clone(False)
                                BASE1_2 = NSt(1).Clone(False)
                            Else
                                BASE1_1 = NSt(1).Clone(False)
                                BASE1_2 = NSt(0).Clone(False)
                            End If
                        End If
                    Else
                        If Me.N2 = WLS(Me.WL2_Index).N1 Then
                            jjj = WLS(Me.WL2_Index).N1
                        Else
                            jjj = WLS(Me.WL2_Index).N2
                        End If

                        If jjj = WLS(Me.WL2_Index).N1 Then
                            BASE1_1 = NN(WLS(Me.WL2_Index).N1).Clone(False)
                            BASE1_2 = NN(WLS(Me.WL2_Index).N2).Clone(False)

                        Else
                            BASE1_1 = NN(WLS(Me.WL2_Index).N2).Clone(False)
                            BASE1_2 = NN(WLS(Me.WL2_Index).N1).Clone(False)
                        End If
                    End If

                    Length2 = Math.Sqrt((BASE1_2.X - BASE1_1.X) ^ 2.0# + (BASE1_2.Y - BASE1_1.Y) ^ 2.0# + (BASE1_2.Z - BASE1_1.Z) ^ 2.0#)
                    LspanX = (BASE1_2.X - BASE1_1.X) / Length2
                    LspanY = (BASE1_2.Y - BASE1_1.Y) / Length2

                    BaseN2.X = BASE1_1.X + OFFSET1 * LspanX
                    BaseN2.Y = BASE1_1.Y + OFFSET1 * LspanY
                    BaseN2.Z = WLS(Me.WL2_Index).Z


                End If

                If Me.UseWaleN1 Then Call FindAngle_From3Points(BaseN1.X, BaseN1.Y, BaseN2.X, BaseN2.Y, NN(iii).X, NN(iii).Y)
                If Me.UseWaleN2 Then Call FindAngle_From3Points(BaseN2.X, BaseN2.Y, BaseN1.X, BaseN1.Y, NN(jjj).X, NN(jjj).Y)

                ' Full 3D distance, so a difference in wale elevations adds to the length.
                Return Math.Sqrt((BaseN2.X - BaseN1.X) ^ 2.0# + (BaseN2.Y - BaseN1.Y) ^ 2.0# + (BaseN2.Z - BaseN1.Z) ^ 2.0#)

            Catch ex As Exception

            End Try

        End Function


        ''' <summary>
        ''' Like Return_NetLength, but each wale end is then pushed square off the wale line by the
        ''' wale's plan width plus Lconnector, and two connector lengths are taken off the result.
        ''' Wale end nodes always come from NN here; there is no bracing-line branch.
        ''' </summary>
        Public Function Return_NetLengthMinusWalersAndConnectors(ByRef NN As List(Of NODE),
                                                         ByRef MyI As ProjectInformation,
                                                         ByRef BETA As Double,
                                                         ByRef C_Off As Double,
                                                         ByRef AutoC_off As Boolean,
                                                         ByRef WLS As List(Of MOD_Wales3D.WaleSegment),
                                                         ByRef Lconnector As Double,
                                                         ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

            Dim LspanX, LspanY As Double
            Dim OFFSET0, OFFSET1, Length1, Length2 As Double

            Dim W1, W2 As Double


            Dim BaseN1, BaseN2, BASE1_1, BASE1_2, BASE2_1, BASE2_2 As NODE
            BaseN1 = New NODE(False)
            BaseN2 = New NODE(False)
            BASE1_1 = New NODE(False)
            BASE1_2 = New NODE(False)

            Dim BETA0, BETA1 As Double

            Dim iii As Integer
            Dim jjj As Integer
            Dim dirX, dirY As Integer

            ' These pick the sign of the 90° turn. BASE1_1 is also reversed whenever the sign is
            ' +1, so both cases shift the end to the same side: the wale's N1-to-N2 direction
            ' turned by -90°.
            dirX = 1
            dirY = 1

            Try

                Dim SP1 As Integer = Me.SP_Index
                BaseN1 = NN(Me.N1).Clone(False)
                BaseN2 = NN(Me.N2).Clone(False)
                OFFSET0 = 0.0#
                OFFSET1 = 0.0#

                If Me.UseWaleN1 Then
                    OFFSET0 = Me.OFFset1
                End If

                If Me.UseWaleN2 Then
                    OFFSET1 = Me.OFFset2
                End If


                If Me.UseWaleN1 Then

                    If Me.N1 = WLS(Me.WL1_Index).N1 Then
                        iii = WLS(Me.WL1_Index).N1
                        dirX = -1
                    Else
                        iii = WLS(Me.WL1_Index).N2
                    End If


                    If iii = WLS(Me.WL1_Index).N1 Then
                        BASE1_1 = NN(WLS(Me.WL1_Index).N1).Clone(False)
                        BASE1_2 = NN(WLS(Me.WL1_Index).N2).Clone(False)
                    Else
                        BASE1_1 = NN(WLS(Me.WL1_Index).N2).Clone(False)
                        BASE1_2 = NN(WLS(Me.WL1_Index).N1).Clone(False)
                    End If

                    Length1 = Math.Sqrt((BASE1_2.X - BASE1_1.X) ^ 2.0# + (BASE1_2.Y - BASE1_1.Y) ^ 2.0# + (BASE1_2.Z - BASE1_1.Z) ^ 2.0#)
                    ' Angle of the wale direction from the X axis, in radians; a quarter turn is
                    ' added to it below before Cos and Sin are taken.
                    BETA0 = Mod_Math.FindAnglefromX(BASE1_1, BASE1_2)
                    LspanX = (BASE1_2.X - BASE1_1.X) / Length1
                    LspanY = (BASE1_2.Y - BASE1_1.Y) / Length1

                    BaseN1.X = BASE1_1.X + OFFSET0 * LspanX
                    BaseN1.Y = BASE1_1.Y + OFFSET0 * LspanY
                    BaseN1.Z = WLS(Me.WL1_Index).Z


                End If

                If Me.UseWaleN2 Then
                    If Me.N2 = WLS(Me.WL2_Index).N1 Then
                        jjj = WLS(Me.WL2_Index).N1
                        dirY = -1
                    Else
                        jjj = WLS(Me.WL2_Index).N2
                    End If

                    If jjj = WLS(Me.WL2_Index).N1 Then
                        BASE2_1 = NN(WLS(Me.WL2_Index).N1).Clone(False)
                        BASE2_2 = NN(WLS(Me.WL2_Index).N2).Clone(False)

                    Else
                        BASE2_1 = NN(WLS(Me.WL2_Index).N2).Clone(False)
                        BASE2_2 = NN(WLS(Me.WL2_Index).N1).Clone(False)
                    End If

                    Length2 = Math.Sqrt((BASE2_2.X - BASE2_1.X) ^ 2.0# + (BASE2_2.Y - BASE2_1.Y) ^ 2.0# + (BASE2_2.Z - BASE2_1.Z) ^ 2.0#)
                    BETA1 = Mod_Math.FindAnglefromX(BASE2_1, BASE2_2)
                    LspanX = (BASE2_2.X - BASE2_1.X) / Length2
                    LspanY = (BASE2_2.Y - BASE2_1.Y) / Length2

                    BaseN2.X = BASE2_1.X + OFFSET1 * LspanX
                    BaseN2.Y = BASE2_1.Y + OFFSET1 * LspanY
                    BaseN2.Z = WLS(Me.WL2_Index).Z


                End If



                If Me.UseWaleN1 Then
                    Dim BALPHA As Double = Mod_Math.FindAngle_From3Points(BaseN1.X, BaseN1.Y, BaseN2.X, BaseN2.Y, NN(iii).X, NN(iii).Y) * 180 / Math.PI
                    ' The plan width of the wale section, scaled by ConvDX, plus the connector
                    ' length sets how far the end moves. Example: a wale running along +X from its
                    ' N1 gives BETA0 = 0, then -π/2; with W1 = 0.5 and Lconnector = 0.2, BaseN1.Y
                    ' drops by 0.7.
                    W1 = WLS(Me.WL1_Index).WaleSegment_PlanWidth(P3.WaleSections, P3.DesignSections, P3.WallPerimeters, P3.HydraulicWalers, P3.TimberWalerSections, P3) * P3.GeneralInfo.ConvDX
                    BETA0 += +dirX * Math.PI / 2
                    BaseN1.X += (W1 + Lconnector) * Math.Cos(BETA0)
                    BaseN1.Y += (W1 + Lconnector) * Math.Sin(BETA0)

                End If

                If Me.UseWaleN2 Then

                    Dim BALPHA As Double = Mod_Math.FindAngle_From3Points(BaseN2.X, BaseN2.Y, BaseN1.X, BaseN1.Y, NN(jjj).X, NN(jjj).Y) * 180 / Math.PI
                    W2 = WLS(Me.WL2_Index).WaleSegment_PlanWidth(P3.WaleSections, P3.DesignSections, P3.WallPerimeters, P3.HydraulicWalers, P3.TimberWalerSections, P3) * P3.GeneralInfo.ConvDX
                    BETA1 += +dirY * Math.PI / 2
                    BaseN2.X += (W2 + Lconnector) * Math.Cos(BETA1)
                    BaseN2.Y += (W2 + Lconnector) * Math.Sin(BETA1)

                End If

                ' The connector length is removed twice whatever the UseWaleN flags are. Example:
                ' ends 10 apart, each moved 0.7 toward the other, give 8.6, then 8.2 after
                ' subtracting 0.4.
                Dim L As Double = Math.Sqrt((BaseN2.X - BaseN1.X) ^ 2.0# + (BaseN2.Y - BaseN1.Y) ^ 2.0# + (BaseN2.Z - BaseN1.Z) ^ 2.0#)
                L -= Lconnector * 2.0#

                Return L

            Catch ex As Exception

            End Try

        End Function

        ''' <summary>
        ''' Total weight of the strut: its length times the per-length weight of its section. The
        ''' length is Lfree once MySupport exists, used as it stands even when it is 0; otherwise it
        ''' is the straight distance between the start and end nodes. Section types outside 0 to 3
        ''' give 0.
        ''' </summary>
        Public Function Return_Weight(ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

            Dim UdLw As Double
            Dim Ltot As Double
            Dim STN1, STN2 As NODE

            If Me.MySupport Is Nothing = True Then
                Dim STNS As List(Of NODE) = Me.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
                STN1 = STNS(0)
                STN2 = STNS(1)
                Ltot = Mod_Math.Node_Distance(STN1, STN2)
            Else
                Ltot = Me.MySupport.Lfree



            End If

            ' SP_Index points into a different project list for each section type.
            Select Case Me.StrutSectionType
                Case 0 'steel
                    UdLw = Me.Return_Weight(P3.GeneralInfo, P3.Struts(Me.SP_Index), Ltot)
                Case 1 'hydraulic
                    UdLw = Me.Return_Weight(P3.GeneralInfo, P3.HydraulicStruts(Me.SP_Index).MainStrutSection, Ltot)
                Case 2 'timber
                    UdLw = Ltot * P3.TimberStrutSections(Me.SP_Index).GetWeight(P3.Timber, P3.GeneralInfo)
                Case 3 'Reinf. Concrete
                    UdLw = Ltot * P3.Slabs(Me.SP_Index).W
            End Select

            Return UdLw

        End Function

        ''' <summary>
        ''' Steel self-weight is length × area × ConvDX² × SM, doubled for a double member; SM is
        ''' 7.85 unless UnitSystem is 1, where 0.245 is used. Example: Ltot = 10 and A × ConvDX² =
        ''' 0.01 for a single member give 0.785.
        ''' </summary>
        Public Function Return_Weight(ByRef MyI As ProjectInformation, ByRef STR1 As Strut, ByRef Ltot As Double) As Double

            Dim SM As Double = 7.85
            If MyI.UnitSystem = 1 Then SM = 0.245

            Return Ltot * STR1.BM.A * MyI.ConvDX ^ 2.0# * SM * If(STR1.IsDoubleMember, 2.0, 1.0)

        End Function

        ''' <summary>
        ''' Weight in force units: length times per-length weight. Unlike Return_Weight, a zero
        ''' Lfree falls back to the node-to-node length from Return_Length.
        ''' </summary>
        Public Function Return_Weight_ForceUnits(ByRef p3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim L As Double

            If Me.MySupport Is Nothing = False Then
                L = Me.MySupport.Lfree
                If L = 0 Then
                    L = Me.Return_Length(p3)
                End If
            Else
                L = Me.Return_Length(p3)
            End If

            Dim W_N As Double

            ' Steel and hydraulic BM.W values are converted with ConvWLtoF, and only steel is
            ' doubled for a double member. Timber and slab weights are used as returned, without
            ' conversion.
            Select Case Me.StrutSectionType
                Case 0 'Steel
                    W_N = p3.Struts(Me.SP_Index).BM.W
                    If p3.Struts(Me.SP_Index).IsDoubleMember Then W_N *= 2
                    W_N *= p3.GeneralInfo.ConvWLtoF
                Case 1 'hydraulic
                    W_N = p3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.W
                    W_N *= p3.GeneralInfo.ConvWLtoF
                Case 2 'timber
                    W_N = p3.TimberStrutSections(Me.SP_Index).GetWeight(p3.Timber, p3.GeneralInfo)
                Case 3
                    W_N = p3.Slabs(Me.SP_Index).W
            End Select

            Return L * W_N

        End Function

        ''' <summary>
        ''' The same per-length weight as in Return_Weight_ForceUnits, without the length; the two
        ''' Select blocks must stay in step.
        ''' </summary>
        Public Function Return_Weight_perunitlength_ForceUnits(ByRef p3 As MOD_3D_Project.Project3D_Deep) As Double

            Dim W_N As Double

            Select Case Me.StrutSectionType
                Case 0 'Steel
                    W_N = p3.Struts(Me.SP_Index).BM.W
                    If p3.Struts(Me.SP_Index).IsDoubleMember Then W_N *= 2
                    W_N *= p3.GeneralInfo.ConvWLtoF
                Case 1 'hydraulic
                    W_N = p3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.W
                    W_N *= p3.GeneralInfo.ConvWLtoF
                Case 2 'timber
                    W_N = p3.TimberStrutSections(Me.SP_Index).GetWeight(p3.Timber, p3.GeneralInfo)
                Case 3
                    W_N = p3.Slabs(Me.SP_Index).W
            End Select

            Return W_N

        End Function

        ''' <summary>
        ''' Straight 3D distance between the first two nodes from GetStartEndNodes; the list must
        ''' hold at least two nodes.
        ''' </summary>
        Public Function Return_Length(ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

            Dim STN1, STN2 As NODE
            Dim STNS As List(Of NODE) = Me.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
            STN1 = STNS(0)
            STN2 = STNS(1)
            Return Node_Distance(STN1, STN2)


        End Function

        ''' <summary>
        ''' Runs the structural check for every active stage, or only the stages IsCalculated marks
        ''' when that list is given. Each stage's structural factor comes from the design section's
        ''' soil code, and the maxima are updated at the end.
        ''' </summary>
        Public Sub PerformStructuralChecks(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyIndex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional IsCalculated As List(Of Boolean) = Nothing)

            Dim FS_STR As Double = 1.0#
            Dim UseDA_FS_STR As Boolean
            Dim Codes As Integer
            Dim MyCODE As New MOD_SoilCodes.General_SoilCode

            Call MOD_SoilCodes.Reset_SoilCode(MyCODE)

            Dim MN As Integer

            Dim n As Integer = Me.IsActive.GetUpperBound(0)

            ' Reallocating MyXML drops the per-stage reports from any earlier run.
            ReDim Me.MySupport.MyXML(n)

            Call SetSupportUnbracedLengthsForLengthPoints()

            If IsCalculated Is Nothing Then
                For I As Integer = 0 To Me.IsActive.GetUpperBound(0)
                    If Me.IsActive(I) Then
                        UseDA_FS_STR = False
                        ' MN clamps the stage number to the design section's stage count for the
                        ' staging lookups.
                        MN = Math.Min(I, DS.GetNumberOfStages)
                        ' When a soil code applies, its F_Wall becomes FS_STR, with zero or
                        ' negative values replaced by 1. FS_STR is not reset between stages, so a
                        ' later stage with no code keeps the last factor set; only UseDA_FS_STR
                        ' goes back to False.
                        If DS.Staging(0).S(0).UseMultipleCodes Or DS.Staging(0).S(MN).SoilCode_Use Then
                            Codes = DS.Return_CurrentUserSoilCode
                            Call DS.Return_TempUserCode(MN, Codes, MyCODE)
                            UseDA_FS_STR = MyCODE.S(0).UseWallFS
                            FS_STR = MyCODE.S(0).F_Wall
                            If FS_STR <= 0 Then FS_STR = 1
                        End If

                        ' A fresh XML result must exist before the per-stage overload, which
                        ' writes into MyXML(I).
                        Me.MySupport.MyXML(I) = New MOD_XmlResults.MyXML_Result
                        Call PerformStructuralChecks(I, DS, MyIndex, UseDA_FS_STR, FS_STR, P3)
                    End If
                Next
            Else

                ' Stages past the end of IsCalculated reuse its last entry: with 3 entries, stage
                ' 5 reads IsCalculated(2). An empty list makes Ix -1, and the lookup throws.
                Dim Nx As Integer = IsCalculated.Count - 1
                For I As Integer = 0 To Me.IsActive.GetUpperBound(0)
                    Dim Ix As Integer = Math.Min(I, Nx)
                    If Me.IsActive(I) And IsCalculated(Ix) Then
                        UseDA_FS_STR = False
                        MN = Math.Min(I, DS.GetNumberOfStages)
                        If DS.Staging(0).S(0).UseMultipleCodes Or DS.Staging(0).S(MN).SoilCode_Use Then
                            Codes = DS.Return_CurrentUserSoilCode
                            Call DS.Return_TempUserCode(MN, Codes, MyCODE)
                            UseDA_FS_STR = MyCODE.S(0).UseWallFS
                            FS_STR = MyCODE.S(0).F_Wall
                            If FS_STR <= 0 Then FS_STR = 1
                        End If

                        Me.MySupport.MyXML(I) = New MOD_XmlResults.MyXML_Result
                        Call PerformStructuralChecks(I, DS, MyIndex, UseDA_FS_STR, FS_STR, P3)
                    End If
                Next

            End If

            ' Runs after the loop, so the maxima cover every stage, including stages not rechecked
            ' in this call.
            Call SetMaxMinStressChecks()

        End Sub

        ''' <summary>
        ''' Checks one stage, MyN. With 3D FEM results, beam checks and loads are built from them.
        ''' Otherwise, connected splays are checked under the full splayed load, and a plain strut
        ''' gets Lfree set to its plan length before the simple check. MyXML(MyN) must already
        ''' exist.
        ''' </summary>
        Public Sub PerformStructuralChecks(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyIndex As Integer, ByVal UseDA_FS_STR As Boolean, ByVal MyDesignApproachFSTR As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim MyST_NEW As New MOD_Supports.Support_New
            Dim I As Integer
            Me.MySupport.Index = Me.SP_Index


            Dim MyXML As MOD_XmlResults.MyXML_Result = Me.MySupport.MyXML(MyN)
            MyXML.Add_SimpleText("Calculations for 3D strut " & Me.Name & ", for stage " & MyN)
            Me.MySupport.StrutSectionType = Me.StrutSectionType

            If Me.Has3FEMresults(MyN) Then
                ' An inactive stage that has FEM results falls through to the end and gets no
                ' check.
                I = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
                If Me.IsActive(I) Then

                    MyXML.Add_SimpleText("Calculations for 3D strut " & Me.Name & ", for stage " & MyN & " with loads from 3D FEM")
                    Dim BLC As New List(Of MOD_SteelBeams.Beam_Check)
                    Dim BLL As New List(Of BeamLoad)



                    BLC = SetBeamChecksFor3DFEM(P3, MyIndex, MyN)
                    BLL = SetBeamLoadsFor3DFEM(P3, MyIndex, MyN)

                    Call MyST_NEW.PerformStrutSTRchecks(Me.MySupport, MyN, MyIndex, DS, UseDA_FS_STR, MyDesignApproachFSTR, BLC, BLL, P3)

                    Return
                End If
            Else


                ' SplaysAreConnected is converted with CBool before it is tested.
                If CBool(Me.SplaysAreConnected(MyN, P3.Struts3D)) Then
                    Dim BLC As New List(Of MOD_SteelBeams.Beam_Check)
                    Dim BLL As New List(Of BeamLoad)
                    Call SetupSplayedStrutBeamChecksCompleteLoad(MyN, P3.Struts3D, P3.NODES, DS.ProjectInfo, P3.WallPerimeters, P3.WaleSegments, BLC, BLL, P3)
                    Call MyST_NEW.PerformStrutSTRchecks(Me.MySupport, MyN, MyIndex, DS, UseDA_FS_STR, MyDesignApproachFSTR, BLC, BLL, P3)
                Else
                    Dim NS, NE As New NODE(False)
                    Dim L As Double
                    Call SetStartAndEndNodes(NS, NE, P3.NODES, L, 0, P3.WallPerimeters, P3.WaleSegments, False, P3, False, False)
                    ' Lfree here is the horizontal distance between the ends, and the weight
                    ' methods later reuse it.
                    Me.MySupport.Lfree = Node_DistancePlan(NS, NE)
                    Call MyST_NEW.PerformStrutSTRchecks(Me.MySupport, MyN, MyIndex, DS, UseDA_FS_STR, MyDesignApproachFSTR, P3)
                End If
            End If


        End Sub

        ''' <summary>
        ''' Maxima start at 0, so if every check is 0 or below, the maxima stay 0 and iStageMax
        ''' stays 0.
        ''' </summary>
        Public Sub SetMaxMinStressChecks()

            Dim stMAX, stMAX_STR, stMAX_GEO As Double
            Dim iStageMax As Integer = 0
            Dim I As Integer
            For I = 0 To Me.IsActive.GetUpperBound(0)
                ' The comparison runs before stMAX is updated and uses a strict >, so ties keep
                ' the earliest stage: checks 0.4, 0.9, 0.9 give iStageMax = 1.
                If Me.MySupport.StressCheck(I) > stMAX Then iStageMax = I
                stMAX = Math.Max(Me.MySupport.StressCheck(I), stMAX)
                stMAX_STR = Math.Max(Me.MySupport.StressCheckSTR(I), stMAX_STR)
                stMAX_GEO = Math.Max(Me.MySupport.StressCheckGEO(I), stMAX_GEO)
            Next

            Me.MySupport.iSTmaxCHK = iStageMax
            Me.MySupport.StressCheckMax = stMAX
            Me.MySupport.StressCheckMaxSTR = stMAX_STR
            Me.MySupport.StressCheckMaxGEO = stMAX_GEO

        End Sub

        ''' <summary>
        ''' Display colour for the strut at stage MyN. Stress colouring is asked for only when
        ''' result flag 25 is set and the 3D frame is calculated.
        ''' </summary>
        Public Function Return_StressCheckColor(ByRef MyN As Integer,
                                            ByRef MyDrawMyResults() As Boolean,
                                            ByRef OptDrawBlackWhite As Boolean,
                                            ByRef Frame3DIsCalculated As Boolean,
                                            ByRef HydraulicStruts As List(Of HydraulicStrut)) As Drawing.Color

            Dim MyResultOption As Integer = 0
            Dim DrawMyResults As Boolean

            Dim MyColVal As Color

            ' Section types other than 0 to 2 leave MyColVal as the empty Color.
            Select Case Me.StrutSectionType
                Case 1 'hydraulic
                    MyColVal = HydraulicStruts(Me.SP_Index).MainStrutSection.MyColor
                Case 0 'steel
                    MyColVal = Color.Crimson
                Case 2 'timber
                    MyColVal = Color.BurlyWood
            End Select


            If OptDrawBlackWhite Then
                MyColVal = Color.White

            End If

            Try

                DrawMyResults = False
                If MyDrawMyResults(25) Then
                    If Frame3DIsCalculated Then
                        DrawMyResults = True
                        ' Global envelopes win over envelopes because they are tested last.
                        If Show_Envelopes Then MyResultOption = 1
                        If Show_GlobalEnvelopes Then MyResultOption = 2
                    End If
                End If

                ' This result becomes the returned colour. The section-type colour above is
                ' returned only if something in the block throws, for example when MyDrawMyResults
                ' has fewer than 26 entries.
                MyColVal = Me.Return_StressCheckColor(MyN, DrawMyResults, MyResultOption, OptDrawBlackWhite, Frame3DIsCalculated)


            Catch ex As Exception

            End Try

            Return MyColVal

        End Function
        ''' <summary>
        ''' Returns Crimson, or white in black-and-white mode, unless stress colouring is requested
        ''' and the frame is calculated. In that case SupportStressColor picks the colour from
        ''' MySupport for the stage, clamped to the last IsActive stage.
        ''' </summary>
        Public Function Return_StressCheckColor(ByRef MyN As Integer,
                                                ByRef ShowStressCheckB As Boolean,
                                                ByRef ResultOptionB As Integer,
                                                ByRef OptDrawBlackWhite As Boolean,
                                                ByRef Frame3DIsCalculated As Boolean) As Drawing.Color

            Dim MyColVal As Color = Color.Crimson
            If OptDrawBlackWhite Then MyColVal = Color.White

            If Frame3DIsCalculated And ShowStressCheckB Then
                Dim MIN As Integer = Math.Min(MyN, Me.IsActive.GetUpperBound(0))

                MyColVal = DrawDeepEX2D.SupportStressColor(Me.MySupport, MIN, 0, ResultOptionB)
            End If

            Return MyColVal

        End Function

        ''' <summary>
        ''' Structural factor for stage MyN; it is 1 for a service-level steel code. Otherwise it
        ''' starts as the stage's FS_STR_Wall when UseWallFS is set. That value is replaced by the
        ''' soil code's F_Wall only when a code applies and the code's UseWallFS is true.
        ''' </summary>
        Public Function Return_STR_SafetyFactor(ByRef MyN As Integer,
                                                ByRef DS As MOD_DesignSection.DesignSection,
                                                ByRef MyC As MOD_SteelCodes.Steel_Code) As Double

            Dim FS As Double = 1.0#

            If MyC.IsService = False Then
                Dim Fct_CQT_F As Double = 1.0#
                Dim MyCODE As New MOD_SoilCodes.General_SoilCode
                Dim Codes As Integer

                Call MOD_SoilCodes.Reset_SoilCode(MyCODE)
                Dim MN As Integer = Math.Min(MyN, DS.GetNumberOfStages)
                If DS.Staging(0).S(MN).UseWallFS Then FS = DS.Staging(0).S(MN).FS_STR_Wall

                If DS.Staging(0).S(0).UseMultipleCodes Or DS.Staging(0).S(MN).SoilCode_Use Then

                    Codes = DS.Return_CurrentUserSoilCode
                    Call DS.Return_TempUserCode(MN, Codes, MyCODE)

                    Dim DAFS = MyCODE.S(0).UseWallFS
                    Fct_CQT_F = MyCODE.S(0).F_Wall
                    ' A zero or negative F_Wall becomes 1.
                    If Fct_CQT_F <= 0 Then Fct_CQT_F = 1.0#

                    If DAFS Then FS = Fct_CQT_F

                End If

            End If

            Return FS

        End Function


    End Class


End Module

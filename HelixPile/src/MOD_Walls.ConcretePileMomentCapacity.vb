' Moves staged wall results into a wall's result arrays and checks concrete pile sections against
' their moment–axial capacity envelopes. Copy_Results_ToWall takes arrays laid out by stage and
' elevation and writes them by elevation and stage. It either keeps the incoming elevations or
' resamples the results onto the wall's evenly spaced nodes. Concrete_Pile_Mcapacity builds one
' concrete section per diaphragm entry and derives each section's envelope and allowable moments.
' For the stage column MyN it then writes stress ratios and factored capacities to each active
' node, with a separate ratio path for GFRP reinforcement at strength checks.
Option Explicit On
Imports HelixPile.Mod_Math
Imports System.Math
Imports DeepEx

Imports HelixPile.MOD_Soils
Imports DeepEx2.ClothoidClass
Imports GeometryLibNet

Imports ST_New
Imports System.Linq
Imports CBIOS4NET

Imports DeepEx2
Imports System.Numerics
Imports Database5


Partial Module MOD_Walls

    ''' <summary>
    ''' The temp arrays are indexed (stage, point) and are written transposed as (point, stage).
    ''' KeepNodesSame = False keeps the incoming elevations; True keeps the wall's MyW.Nd nodes and
    ''' interpolates the results onto them.
    ''' </summary>
    Public Sub Copy_Results_ToWall(ByRef MyW As MOD_WallResults.WallResults, ByRef Mtemp(,) As Double, ByRef Eltemp() As Double, ByRef VItemp(,) As Double, ByRef VJtemp(,) As Double, ByRef dxtemp(,) As Double, LimitNumberOfStages1 As Boolean, ByRef ST As List(Of Stage), KeepNodesSame As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef Winst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim NoOfZPoints As Integer
        Dim NoOfNodes As Integer
        Dim NumberOfStages As Integer
        Dim K As Integer
        Dim J As Integer
        Dim NodeIndex As Integer
        Dim ytempval As Double
        Dim MoldC(), Voldc(), Vnoldc(), DXOLDC() As Double
        Dim MultLOLD(,), MultROLD(,) As Double
        NodeIndex = 0

        ytempval = 0.0#

        ' The stage count is an upper bound, so stages 0 to NumberOfStages inclusive are copied.
        ' With LimitNumberOfStages1 it is capped by the stage dimension MyW.RES.M had before this
        ' call.
        NumberOfStages = Mtemp.GetUpperBound(0)
        If LimitNumberOfStages1 Then
            NumberOfStages = Min(MyW.RES.M.GetUpperBound(1), NumberOfStages)
        End If

        ''''MATRIX MOMENT VS STAGE,ELEVATION
        NoOfZPoints = Eltemp.GetUpperBound(0)
        If KeepNodesSame = False Then
            ' MultL and MultR are set aside around RedimensionWallParameters and the ReDims below,
            ' then copied back.
            Array_Copy(MyW.RES.MultL, MultLOLD, NoOfZPoints)
            Array_Copy(MyW.RES.MultR, MultROLD, NoOfZPoints)
            RedimensionWallParameters(MyW, NumberOfStages, DS, False, -1, Windex, Winst, P3)
            ReDim Preserve MyW.RES.EL(NoOfZPoints)
            ReDim MyW.RES.M(NoOfZPoints, NumberOfStages)

            ' Arrays redimensioned without Preserve start at zero. MYY, VYI and VYJ are not filled
            ' here, and dz stays zero as no vertical displacement is passed in.
            ReDim MyW.RES.MYY(NoOfZPoints, NumberOfStages)
            ReDim MyW.RES.VI(NoOfZPoints, NumberOfStages)
            ReDim MyW.RES.VJ(NoOfZPoints, NumberOfStages)

            ReDim MyW.RES.VYI(NoOfZPoints, NumberOfStages)
            ReDim MyW.RES.VYJ(NoOfZPoints, NumberOfStages)

            ReDim MyW.dx(NoOfZPoints, NumberOfStages)
            ReDim MyW.dz(NoOfZPoints, NumberOfStages)
            Array_Copy(MultLOLD, MyW.RES.MultL, NoOfZPoints)
            Array_Copy(MultROLD, MyW.RES.MultR, NoOfZPoints)
            For K = 0 To NoOfZPoints
                MyW.RES.EL(K) = Eltemp(K)
                For J = 0 To NumberOfStages
                    MyW.RES.M(K, J) = Mtemp(J, K)
                    MyW.RES.VI(K, J) = VItemp(J, K)
                    MyW.RES.VJ(K, J) = VJtemp(J, K)
                    MyW.dx(K, J) = dxtemp(J, K)
                    MyW.dz(K, J) = 0.0#
                Next J

            Next K
            ' This path returns here, so DeactivateBaseWallSTRaboveCurrentWallTop runs only when
            ' results are resampled onto the wall nodes.
            Exit Sub
        End If

        NoOfNodes = MyW.Nd
        Array_Copy(MyW.RES.MultL, MultLOLD, NoOfNodes)
        Array_Copy(MyW.RES.MultR, MultROLD, NoOfNodes)
        RedimensionWallParameters(MyW, NumberOfStages, DS, False, -1, Windex, Winst, P3)
        ReDim Preserve MyW.RES.EL(NoOfNodes)
        Dim SubLength As Double

        ' Nodes are spaced evenly from the first to the last incoming elevation. For example,
        ' Eltemp running from 10 to 0 with Nd = 4 gives EL = 10, 7.5, 5, 2.5, 0.
        SubLength = Eltemp(0) - Eltemp(NoOfZPoints)
        For K = 0 To NoOfNodes
            MyW.RES.EL(K) = Eltemp(0) - SubLength * K / NoOfNodes
        Next K
        Array_Copy(MultLOLD, MyW.RES.MultL, NoOfNodes)
        Array_Copy(MultROLD, MyW.RES.MultR, NoOfNodes)

        ReDim MyW.RES.M(NoOfNodes, NumberOfStages)
        ReDim MyW.RES.MYY(NoOfNodes, NumberOfStages)
        ReDim MyW.RES.VI(NoOfNodes, NumberOfStages)
        ReDim MyW.RES.VJ(NoOfNodes, NumberOfStages)
        ReDim MyW.RES.VYI(NoOfNodes, NumberOfStages)
        ReDim MyW.RES.VYJ(NoOfNodes, NumberOfStages)

        ReDim MyW.dx(NoOfNodes, NumberOfStages)
        ' One stage's column of each temp array is copied into these 1D buffers, so the lookups
        ' work on a single profile against Eltemp.
        ReDim MoldC(NoOfZPoints)
        ReDim Voldc(NoOfZPoints)
        ReDim Vnoldc(NoOfZPoints)
        ReDim DXOLDC(NoOfZPoints)


        For J = 0 To NumberOfStages

            For K = 0 To NoOfZPoints
                MoldC(K) = Mtemp(J, K)
                DXOLDC(K) = dxtemp(J, K)
                Voldc(K) = VItemp(J, K)
                Vnoldc(K) = VJtemp(J, K)
            Next K
            ' NodeIndex is reset for each stage. After Find_VALatX succeeds, NodeIndex and
            ' NodeIndex + 1 are used as the incoming points around the node, so shears and dx are
            ' interpolated on the same segment as the moment.
            NodeIndex = 0
            For K = 0 To NoOfNodes
                ' When the lookup fails, the node keeps the zero left by the ReDim in M, VI, VJ
                ' and dx for this stage.
                If Find_VALatX(Eltemp, MoldC, MyW.RES.EL(K), ytempval, NodeIndex) = True Then
                    MyW.RES.M(K, J) = ytempval

                    ytempval = Find_VALinBetweenX(MyW.RES.EL(K), Eltemp(NodeIndex), Voldc(NodeIndex), Eltemp(NodeIndex + 1), Voldc(NodeIndex + 1))

                    MyW.RES.VI(K, J) = ytempval
                    ytempval = Find_VALinBetweenX(MyW.RES.EL(K), Eltemp(NodeIndex), Vnoldc(NodeIndex), Eltemp(NodeIndex + 1), Vnoldc(NodeIndex + 1))

                    MyW.RES.VJ(K, J) = ytempval
                    ytempval = Find_VALinBetweenX(MyW.RES.EL(K), Eltemp(NodeIndex), DXOLDC(NodeIndex), Eltemp(NodeIndex + 1), DXOLDC(NodeIndex + 1))

                    MyW.dx(K, J) = ytempval


                End If
            Next K
            ' Any exception from the deactivation is discarded, so the remaining stages are still
            ' processed.
            Try
                DS.WallElements(0).DeactivateBaseWallSTRaboveCurrentWallTop(J, MyW, DS.WallElements, Windex)
            Catch ex As Exception

            End Try

        Next J
    End Sub

    ''' <summary>
    ''' Each node K uses the section chosen by MyW.SlabIndex(K), and nodes flagged in
    ''' DoNotUseBaseWall are left untouched. StressCheckM holds the moment ratio, StressCheck the
    ''' governing ratio, and MultR/MultL the capacities divided by FS.
    ''' </summary>
    Public Sub Concrete_Pile_Mcapacity(MyN As Integer, ByRef MyW As MOD_WallBeamResults.WallBeamResults, MyP() As Double, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef DS As MOD_DesignSection.DesignSection, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef FS As Double, ByRef MyWsec As Wall, ByRef PHI_GFRP As Double, ByRef IsSLS As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)

        '=====================================================================
        ' Set data
        Dim RCsolve1 As New RCsolver
        Dim CSIcodeIndex As Integer
        CSIcodeIndex = DS.ConcCodeIndex
        Dim codeSelected As Integer
        ' Select Case True takes the first flag that is set. CSA, or no flag set, leaves
        ' codeSelected at its default 0, the same value as EC2.
        Select Case True

            Case CC.IsACI : codeSelected = 2
            Case CC.IsEC2 : codeSelected = 0
            Case CC.IsCSA
        End Select

        RCsolve1.Code_Selected = codeSelected
        RCsolve1.CurrentConcreteCode = CSIcodeIndex
        Dim NoOfNodes As Integer
        ' NoOfNodes here counts section definitions from the diaphragm, not wall nodes; the arrays
        ' below hold one entry per section, indices 0 to NoOfNodes.
        NoOfNodes = MyWsec.Diaphragm.GetUpperBound(0)
        Dim ConcreteSec1(NoOfNodes) As ConcreteSection
        Dim RC1(NoOfNodes) As MOD_ConcreteDetailSection.ConcreteDetailedSection
        Dim Mmax(NoOfNodes), MMin(NoOfNodes) As Double
        Dim K As Integer
        Dim PAn, PAp, PFn, PFp As Double
        Dim CHECK3 As Double
        Dim design_type_1 As Integer = 4
        ' Design type 0 is passed for PileCIDH_GFRP walls and 4 for all others.
        If MyWsec.WallTypeClassIndex = ELE_TYPE.PileCIDH_GFRP Then design_type_1 = 0
        Set_Dummy_ConcreteSectionsFromWall(RCsolve1, MyWsec, ConcreteSec1, CSIcodeIndex, False, design_type_1, False, MyI)

        For K = 0 To NoOfNodes
            RC1(K) = New MOD_ConcreteDetailSection.ConcreteDetailedSection

            RC1(K).SetFromConcreteSection(ConcreteSec1(K), 0.0, True, True, True, 0, True, 1, MCONC, MREB, MyI)

            RC1(K).GenerateEnvelope(MREB, MCONC, ConcreteSec1(K), ConcreteCodes(CSIcodeIndex), PHI_GFRP, MyI)
            ' The envelope built by the detailed section is copied onto the plain section, so its
            ' DetermineAllowable calls below read it.
            Array_Copy(RC1(K).Menv, ConcreteSec1(K).Menv)
            Array_Copy(RC1(K).Nenv, ConcreteSec1(K).Nenv)
            ConcreteSec1(K).DetermineAllowableMomentsFromEnvelope(Mmax(K), MMin(K))
        Next K


        Dim GFRPmcr(NoOfNodes) As Double
        Dim GFRP As Boolean = False

        ' The GFRP cracking limits are computed only at strength checks (IsSLS False); otherwise
        ' every node takes the ordinary branch below.
        If MyWsec.UseGFRP = True And IsSLS = False Then
            For K = 0 To NoOfNodes
                GFRPmcr(K) = GFRP_DesignCode.AASHTO_MinFactoredMoment_FromConcCracking(MCONC, ConcreteSec1(K), DS.ProjectInfo)


            Next K
            GFRP = True
        End If

        If GFRP = False Then
            For K = 0 To MyW.Nd

                If MyW.DoNotUseBaseWall(K, MyN) = False Then

                    ' md and ma start as the section's allowable moments from Mmax and MMin. With
                    ' axial load they are passed again with MyP(K) before MultR and MultL are set.
                    Dim md As Double = Mmax(MyW.SlabIndex(K))
                    Dim ma As Double = MMin(MyW.SlabIndex(K))

                    MyW.StressCheckM(K, MyN) = WALL_STR_CHECK(MyW.M(K, MyN), md, ma, FS)
                    MyW.StressCheck(K, MyN) = MyW.StressCheckM(K, MyN)
                    If MyP(K) <> 0 Then
                        ConcreteSec1(MyW.SlabIndex(K)).DetermineAllowableMomentsFromEnvelope(md, ma, MyP(K), True)
                        If MyW.M(K, MyN) <> 0 Then
                            ' With user rebars the two sides may differ, so ma is used for the
                            ' opposite sign; otherwise md serves both.
                            Dim mCHECK As Double = WALL_STR_CHECK(MyW.M(K, MyN), md, If(ConcreteSec1(MyW.SlabIndex(K)).UseUserRebars, ma, md), FS)
                            MyW.StressCheckM(K, MyN) = mCHECK

                            ConcreteSec1(NoOfNodes).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ConcreteSec1(MyW.SlabIndex(K)), PAn, PAp, PFn, PFp, MyW.M(K, MyN), MyP(K), False)
                            Try
                                ' CHECK3 compares the length of the load vector (M, P) with the
                                ' length of the capacity vector (PAn, PAp). For example, M = 30, P
                                ' = 40, PAn = 60, PAp = 80 and FS = 1.5 give 1.5 × 50 / 100 =
                                ' 0.75.
                                CHECK3 = FS * System.Math.Sqrt((MyW.M(K, MyN) ^ 2) + (MyP(K) ^ 2)) / System.Math.Sqrt((PAn ^ 2) + (PAp ^ 2))

                            Catch ex As Exception
                                CHECK3 = 100
                            End Try
                        Else
                            MyW.StressCheckM(K, MyN) = 0

                            ConcreteSec1(NoOfNodes).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ConcreteSec1(MyW.SlabIndex(K)), PAn, PAp, PFn, PFp, MyW.M(K, MyN), MyP(K), False)

                            ' With zero moment only the axial ratio is checked. For example, P =
                            ' 200, PAn = 500 and FS = 1.5 give 0.6.
                            CHECK3 = FS * System.Math.Abs(MyP(K) / PAn)

                        End If
                        ' The governing ratio is the larger of the moment check and the combined
                        ' axial check.
                        MyW.StressCheck(K, MyN) = Max(MyW.StressCheckM(K, MyN), CHECK3)
                    End If

                    If ConcreteSec1(MyW.SlabIndex(K)).UseUserRebars = True Then
                        ' The asymmetric case keeps ma as the opposite-side capacity; the else
                        ' branch gives both sides md / FS.
                        MyW.MultR(K, MyN) = md / FS
                        MyW.MultL(K, MyN) = ma / FS
                    Else
                        MyW.MultR(K, MyN) = md / FS
                        MyW.MultL(K, MyN) = md / FS
                    End If

                End If
            Next K

        Else
            For K = 0 To MyW.Nd
                ' MyFS is FS copied per node. It is used for WALL_STR_CHECK and the MultR/MultL
                ' division, while CHECK3 still uses FS.
                Dim MyFS As Double = FS
                If MyW.DoNotUseBaseWall(K, MyN) = False Then

                    Dim md As Double = Mmax(MyW.SlabIndex(K))
                    Dim ma As Double = MMin(MyW.SlabIndex(K))


                    If ConcreteSec1(MyW.SlabIndex(K)).UseUserRebars = True Then
                        MyW.StressCheckM(K, MyN) = WALL_STR_CHECK(MyW.M(K, MyN), md, ma, MyFS)
                    Else
                        MyW.StressCheckM(K, MyN) = WALL_STR_CHECK(MyW.M(K, MyN), md, md, MyFS)

                    End If

                    MyW.StressCheck(K, MyN) = MyW.StressCheckM(K, MyN)

                    If MyP(K) <> 0 Then
                        ConcreteSec1(MyW.SlabIndex(K)).DetermineAllowableMomentsFromEnvelope(md, ma, MyP(K), True)

                        Dim mCHECK As Double = WALL_STR_CHECK(MyW.M(K, MyN), md, If(ConcreteSec1(MyW.SlabIndex(K)).UseUserRebars, ma, md), MyFS)
                        MyW.StressCheckM(K, MyN) = mCHECK

                        ConcreteSec1(NoOfNodes).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ConcreteSec1(MyW.SlabIndex(K)), PAn, PAp, PFn, PFp, MyW.M(K, MyN), MyP(K), False)
                        Try
                            ' The GFRP interaction sums the squared ratios of moment to PAp and
                            ' axial to PAn. For example, M = 40, PAp = 100, P = 30, PAn = 100 and
                            ' FS = 2 give 2 × √(0.16 + 0.09) = 1.0. Unlike the other branch, zero
                            ' moment also goes through this formula.
                            CHECK3 = FS * System.Math.Sqrt(((MyW.M(K, MyN) / PAp) ^ 2) + ((MyP(K) / PAn) ^ 2))

                        Catch ex As Exception
                            CHECK3 = 100
                        End Try
                        MyW.StressCheck(K, MyN) = Max(MyW.StressCheckM(K, MyN), CHECK3)
                    End If

                    If ConcreteSec1(MyW.SlabIndex(K)).UseUserRebars = True Then
                        MyW.MultR(K, MyN) = md / MyFS
                        MyW.MultL(K, MyN) = ma / MyFS
                    Else
                        MyW.MultR(K, MyN) = md / MyFS
                        MyW.MultL(K, MyN) = md / MyFS

                    End If
                    ' MultL and MultR now hold this pass's capacities over FS. The demand is checked
                    ' against the smaller of the GFRP cracking limit and that capacity. For example,
                    ' M = 60, GFRPmcr = 40 and MultL = 50 give 60/40 = 1.5.
                    If Math.Abs(MyW.M(K, MyN)) > Math.Min(GFRPmcr(MyW.SlabIndex(K)), MyW.MultL(K, MyN)) Then
                        Dim CHECK = System.Math.Abs(MyW.M(K, MyN)) / Math.Min(GFRPmcr(MyW.SlabIndex(K)), MyW.MultL(K, MyN))
                        If Double.IsNaN(CHECK) Then CHECK = 100
                        MyW.StressCheck(K, MyN) = Math.Max(MyW.StressCheck(K, MyN), CHECK)
                        MyW.StressCheckM(K, MyN) = CHECK
                    End If
                    ' This is the same check against MultR. When both limits are exceeded,
                    ' StressCheckM ends with this ratio while StressCheck keeps the largest of
                    ' all.
                    If Math.Abs(MyW.M(K, MyN)) > Math.Min(GFRPmcr(MyW.SlabIndex(K)), MyW.MultR(K, MyN)) Then
                        Dim CHECK = System.Math.Abs(MyW.M(K, MyN)) / Math.Min(GFRPmcr(MyW.SlabIndex(K)), MyW.MultR(K, MyN))

                        If Double.IsNaN(CHECK) Then CHECK = 100
                        MyW.StressCheck(K, MyN) = Math.Max(MyW.StressCheck(K, MyN), CHECK)
                        MyW.StressCheckM(K, MyN) = CHECK
                    End If

                End If
            Next K

        End If

    End Sub

End Module

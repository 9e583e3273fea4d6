' Builds and maintains the soil springs of a wall model, stage by stage. Each node carries four
' springs, SpLI and SpLJ on the left and SpRI and SpRJ on the right, and each spring property is
' an array indexed by stage. Redim_WallSoilSprings sizes those arrays, SV_Springs copies vertical
' stresses in, SetUp_SoilSprings_AtRest turns them into at-rest pressures, and Activate_Springs
' switches springs on or off and sets their widths. Reset_SoilSprings then reads that pressure and
' width to seed spring forces. ReSet_PoissonVALS assigns Poisson ratios by soil layer, and
' ExamineDeadManWallSafetyFactors runs a deadman wall adjustment for each stage.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox
Imports DeepEx.GEO
Imports DeepEx.GEO.DXFStuff
Imports HelixPile.MOD_UserSoil3P_PS
Imports HelixPile.PublicModule_SheetPile
Imports TriangleDotNet
Imports TriangleDotNet.Geometry
Imports TriangleDotNet.Meshing

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Module-level instance, so every caller of this module shares the same calculator.
    ''' </summary>
    Public DeepCalculator As New DeepCalculatorSimple
#Region "Soil Springs Set-Up and Reset routines"

    ''' <summary>
    ''' Fills the per-node Poisson arrays from the boring's layers, then sets spring activity
    ''' against each stage's ground surfaces. The layer scan walks nodes and layers together in one
    ''' pass, so it relies on RES.EL falling as idx rises and on layers being listed top down from
    ''' index 1.
    ''' </summary>
    Public Sub ReSet_PoissonVALS(ByVal MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults,
        ByRef MyST As List(Of MOD_StageClass.Stage),
        ByRef MyGWT As MODwater.GroundWater,
        ByRef MySoils As List(Of MODsoils.Soil),
        ByRef MyI As MODprojectInfo.ProjectInformation)


        Dim s As Integer, idx As Integer 'counters
        Dim lyidx As Integer = 1
        ' Layer count decides whether the boundary search below is needed at all.
        Dim ILayer As Integer = MyB.Nlayers
        Dim nspringsL_i As Integer
        Dim nspringsR_i As Integer
        Dim staMax As Integer = MyST.Count - 1
        Dim convINV As Double = Math.Pow(MyI.ConvLD, 2)
        Dim Nd As Double = MyW.Nd


        ' Preserve keeps any values already in the arrays, but every entry from 0 to Nd is
        ' overwritten below anyway.
        ReDim Preserve MyW.nPoissonI(0 To Nd)
        ReDim Preserve MyW.nPoissonJ(0 To Nd)

        Select Case ILayer
            Case 1
                For idx = 0 To Nd
                    MyW.nPoissonI(idx) = MySoils(MyB.MyLayers(lyidx).LayerIndx).v
                    MyW.nPoissonJ(idx) = MySoils(MyB.MyLayers(lyidx).LayerIndx).v
                Next
            Case Is > 1
                'Left Springs
                'Set up the poissons
                lyidx = 1
                For idx = 0 To Nd
                    'update the layer index
                    ' The layer index only moves down, past every layer top the node lies
                    ' below, so EL is expected to fall as idx rises.
                    Do While lyidx + 1 <= ILayer AndAlso MyW.RES.EL(idx) <= MyB.MyLayers(lyidx + 1).EL
                        lyidx = lyidx + 1
                    Loop
                    ' Guard only; the loop condition already stops lyidx at ILayer.
                    lyidx = Math.Min(lyidx, ILayer)
                    'set up the poisson value
                    MyW.nPoissonJ(idx) = MySoils(MyB.MyLayers(lyidx).LayerIndx).v
                Next
                lyidx = 1
                For idx = 0 To Nd
                    'update the layer index
                    Do While lyidx + 1 <= ILayer AndAlso MyW.RES.EL(idx) < MyB.MyLayers(lyidx + 1).EL
                        lyidx = lyidx + 1
                    Loop
                    lyidx = Math.Min(lyidx, ILayer)
                    'set up the poisson value
                    MyW.nPoissonI(idx) = MySoils(MyB.MyLayers(lyidx).LayerIndx).v
                Next
        End Select
        ' Activity is set for every stage, using that stage's own surfaces.
        For s = 0 To staMax
            ' Left side tests against the last point of SurfaceL, the right side against the first
            ' point of SurfaceR.
            nspringsL_i = MyST(s).SurfaceL.GetUpperBound(0)
            nspringsR_i = 0
            For idx = 0 To Nd
                'next, if MyW.RES.EL(idx) is above the surcharge at this point...
                'if the result element is above the ground surface elevation...
                ' disable the springs at this location (the 'Else' condition...)
                If MyW.RES.EL(idx) < MyST(s).SurfaceL(nspringsL_i).Y Then
                    MyW.SpLI(idx).IsActive(s) = True
                    MyW.SpLJ(idx).IsActive(s) = True
                End If
                If MyW.RES.EL(idx) > MyST(s).SurfaceL(nspringsL_i).Y Then
                    MyW.SpLI(idx).IsActive(s) = False
                    MyW.SpLJ(idx).IsActive(s) = False
                End If
                If MyW.RES.EL(idx) = MyST(s).SurfaceL(nspringsL_i).Y Then
                    MyW.SpLI(idx).IsActive(s) = False
                    MyW.SpLJ(idx).IsActive(s) = True
                End If

                If MyW.RES.EL(idx) < MyST(s).SurfaceR(nspringsR_i).Y Then
                    MyW.SpRI(idx).IsActive(s) = True
                    MyW.SpRJ(idx).IsActive(s) = True
                End If
                If MyW.RES.EL(idx) > MyST(s).SurfaceR(nspringsR_i).Y Then
                    MyW.SpRI(idx).IsActive(s) = False
                    MyW.SpRJ(idx).IsActive(s) = False
                End If
                If MyW.RES.EL(idx) = MyST(s).SurfaceR(nspringsR_i).Y Then
                    MyW.SpRI(idx).IsActive(s) = False
                    MyW.SpRJ(idx).IsActive(s) = True
                End If
            Next
        Next s

    End Sub
    ''' <summary>
    ''' At-rest pressure for stage myN, taken as So = Sv * Ko for all four springs. It needs Sv,
    ''' filled by SV_Springs, and Ko already set for that stage. Example: Sv 100 and Ko 0.5 give So
    ''' 50.
    ''' </summary>
    Public Sub SetUp_SoilSprings_AtRest(ByVal myN As Integer, ByRef MyW As MOD_WallResults.WallResults)
        For idx As Integer = 0 To MyW.Nd
            MyW.SpLI(idx).So(myN) = MyW.SpLI(idx).Sv(myN) * MyW.SpLI(idx).Ko(myN)
            MyW.SpLJ(idx).So(myN) = MyW.SpLJ(idx).Sv(myN) * MyW.SpLJ(idx).Ko(myN)
            MyW.SpRI(idx).So(myN) = MyW.SpRI(idx).Sv(myN) * MyW.SpRI(idx).Ko(myN)
            MyW.SpRJ(idx).So(myN) = MyW.SpRJ(idx).Sv(myN) * MyW.SpRJ(idx).Ko(myN)
        Next idx
    End Sub

    ''' <summary>
    ''' Puts stage MyN back to its zero-displacement state. Displacements and both shear terms go to
    ''' 0, and the force R becomes So * bA, so SetUp_SoilSprings_AtRest and the width set in
    ''' Activate_Springs must already have run for this stage. R0, Rmin and Rmax all start equal to
    ''' R. Example: So 50 and bA 2 give R, R0, Rmin and Rmax of 100.
    ''' </summary>
    Public Sub Reset_SoilSprings(ByVal MyN As Integer,
                                 ByRef MyW As MOD_WallResults.WallResults)
        For idx As Integer = 0 To MyW.Nd
            MyW.SpLI(idx).x(MyN) = 0 : MyW.SpLI(idx).x0(MyN) = 0 : MyW.SpLI(idx).xMin(MyN) = 0 : MyW.SpLI(idx).xMax(MyN) = 0 : MyW.SpLI(idx).R(MyN) = MyW.SpLI(idx).So(MyN) * MyW.SpLI(idx).bA(MyN) : MyW.SpLI(idx).R0(MyN) = MyW.SpLI(idx).R(MyN) : MyW.SpLI(idx).Rmin(MyN) = MyW.SpLI(idx).R(MyN) : MyW.SpLI(idx).Rmax(MyN) = MyW.SpLI(idx).R(MyN) : MyW.SpLI(idx).Tshear_A(MyN) = 0 : MyW.SpLI(idx).Tshear_P(MyN) = 0
            MyW.SpLJ(idx).x(MyN) = 0 : MyW.SpLJ(idx).x0(MyN) = 0 : MyW.SpLJ(idx).xMin(MyN) = 0 : MyW.SpLJ(idx).xMax(MyN) = 0 : MyW.SpLJ(idx).R(MyN) = MyW.SpLJ(idx).So(MyN) * MyW.SpLJ(idx).bA(MyN) : MyW.SpLJ(idx).R0(MyN) = MyW.SpLJ(idx).R(MyN) : MyW.SpLJ(idx).Rmin(MyN) = MyW.SpLJ(idx).R(MyN) : MyW.SpLJ(idx).Rmax(MyN) = MyW.SpLJ(idx).R(MyN) : MyW.SpLJ(idx).Tshear_A(MyN) = 0 : MyW.SpLJ(idx).Tshear_P(MyN) = 0
            MyW.SpRI(idx).x(MyN) = 0 : MyW.SpRI(idx).x0(MyN) = 0 : MyW.SpRI(idx).xMin(MyN) = 0 : MyW.SpRI(idx).xMax(MyN) = 0 : MyW.SpRI(idx).R(MyN) = MyW.SpRI(idx).So(MyN) * MyW.SpRI(idx).bA(MyN) : MyW.SpRI(idx).R0(MyN) = MyW.SpRI(idx).R(MyN) : MyW.SpRI(idx).Rmin(MyN) = MyW.SpRI(idx).R(MyN) : MyW.SpRI(idx).Rmax(MyN) = MyW.SpRI(idx).R(MyN) : MyW.SpRI(idx).Tshear_A(MyN) = 0 : MyW.SpRI(idx).Tshear_P(MyN) = 0
            MyW.SpRJ(idx).x(MyN) = 0 : MyW.SpRJ(idx).x0(MyN) = 0 : MyW.SpRJ(idx).xMin(MyN) = 0 : MyW.SpRJ(idx).xMax(MyN) = 0 : MyW.SpRJ(idx).R(MyN) = MyW.SpRJ(idx).So(MyN) * MyW.SpRJ(idx).bA(MyN) : MyW.SpRJ(idx).R0(MyN) = MyW.SpRJ(idx).R(MyN) : MyW.SpRJ(idx).Rmin(MyN) = MyW.SpRJ(idx).R(MyN) : MyW.SpRJ(idx).Rmax(MyN) = MyW.SpRJ(idx).R(MyN) : MyW.SpRJ(idx).Tshear_A(MyN) = 0 : MyW.SpRJ(idx).Tshear_P(MyN) = 0
        Next idx
    End Sub

    ''' <summary>
    ''' Sets activity and widths for one stage MyN. Springs above the ground surface are off, and
    ''' when the design section reports a surface-based wall bottom, springs below that bottom are
    ''' off too.
    ''' </summary>
    Public Sub Activate_Springs(ByVal MyN As Integer,
        ByRef MyW As MOD_WallResults.WallResults,
        ByRef MyST As MOD_StageClass.Stage,
        ByRef DS As MOD_DesignSection.DesignSection,
        ByRef Windex As Integer,
        ByRef MyWinst As MOD_WallResults.WallInstance)

        Dim idx As Integer
        ' Left surface is tested at its last point and the right surface at its first point, as in
        ' ReSet_PoissonVALS.
        Dim Ml As Integer = MyST.SurfaceL.GetUpperBound(0)

        Dim Mr As Integer
        If MyST.SurfaceR IsNot Nothing Then
            ' When SurfaceR is Nothing, Mr stays 0 and is unused, because all right springs are
            ' switched off further down.
            Mr = MyST.SurfaceR.GetLowerBound(0)
        End If
        Dim ActiveWallBot As Double
        Dim ActiveWallBasedOnSurface As Boolean
        ' With a wall instance, the bottom comes from the design section, and
        ' ActiveWallBasedOnSurface is passed in so the call can report whether the bottom cutoff
        ' applies.
        If MyWinst IsNot Nothing Then
            ActiveWallBot = DS.ReturnActiveWallBottom(MyWinst, MyN, Windex, ActiveWallBasedOnSurface)
        Else
            ' Without an instance the bottom is the lowest node elevation and the flag stays
            ' False, so the cutoff block below is skipped.
            ActiveWallBot = Mod_Math.Array_FindMin(MyW.RES.EL)

        End If


        For idx = 0 To MyW.GetNd()
            ' next, if MyW.RES.EL(idx) is above the surcharge at this point...
            ' if the result element is above the ground surface elevation...
            ' disable the springs at this location (the 'Else' condition...)
            If MyW.RES.EL(idx) < MyST.SurfaceL(Ml).Y Then
                MyW.SpLI(idx).IsActive(MyN) = True
                MyW.SpLJ(idx).IsActive(MyN) = True
            ElseIf MyW.RES.EL(idx) = MyST.SurfaceL(Ml).Y Then
                MyW.SpLI(idx).IsActive(MyN) = False
                MyW.SpLJ(idx).IsActive(MyN) = True
            Else
                MyW.SpLI(idx).IsActive(MyN) = False
                MyW.SpLJ(idx).IsActive(MyN) = False

            End If

            If MyST.SurfaceR IsNot Nothing Then
                If MyW.RES.EL(idx) < MyST.SurfaceR(Mr).Y Then
                    MyW.SpRI(idx).IsActive(MyN) = True
                    MyW.SpRJ(idx).IsActive(MyN) = True
                ElseIf MyW.RES.EL(idx) = MyST.SurfaceR(Mr).Y Then
                    MyW.SpRI(idx).IsActive(MyN) = False
                    MyW.SpRJ(idx).IsActive(MyN) = True
                Else
                    MyW.SpRI(idx).IsActive(MyN) = False
                    MyW.SpRJ(idx).IsActive(MyN) = False

                End If
            Else
                ' Without a right surface there is no soil on the right, so both right springs are
                ' off at every node.
                MyW.SpRI(idx).IsActive(MyN) = False
                MyW.SpRJ(idx).IsActive(MyN) = False


            End If
            ' All three widths of all four springs are set to the same value MyW.S, whatever their
            ' activity.
            MyW.SpLI(idx).bA(MyN) = MyW.S
            MyW.SpLI(idx).b(MyN) = MyW.S
            MyW.SpLI(idx).bP(MyN) = MyW.S
            MyW.SpLJ(idx).bA(MyN) = MyW.S
            MyW.SpLJ(idx).b(MyN) = MyW.S
            MyW.SpLJ(idx).bP(MyN) = MyW.S
            MyW.SpRJ(idx).bA(MyN) = MyW.S
            MyW.SpRJ(idx).b(MyN) = MyW.S
            MyW.SpRJ(idx).bP(MyN) = MyW.S
            MyW.SpRI(idx).bA(MyN) = MyW.S
            MyW.SpRI(idx).b(MyN) = MyW.S
            MyW.SpRI(idx).bP(MyN) = MyW.S

            ' Bottom cutoff runs after the surface tests, so it can only switch springs off, never
            ' back on.
            If ActiveWallBasedOnSurface Then
                ' Both sides are rounded to 8 decimals so float noise still counts as equal.
                ' Example: 3.000000001 and 3.0 both round to 3.0 and take the equality branch.
                If Math.Round(MyW.RES.EL(idx), 8) < Math.Round(ActiveWallBot, 8) Then
                    MyW.SpLI(idx).IsActive(MyN) = False
                    MyW.SpLJ(idx).IsActive(MyN) = False
                    MyW.SpRI(idx).IsActive(MyN) = False
                    MyW.SpRJ(idx).IsActive(MyN) = False
                ElseIf Math.Round(MyW.RES.EL(idx), 8) = Math.Round(ActiveWallBot, 8) Then

                    MyW.SpLJ(idx).IsActive(MyN) = False
                    MyW.SpRJ(idx).IsActive(MyN) = False
                Else
                    'leave things alone
                End If

            End If

        Next idx

    End Sub
    Public Sub SV_Springs(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults)

        For idx = 0 To MyW.GetNd
            MyW.SpLI(idx).Sv(MyN) = MyW.SvL(idx, MyN)
            MyW.SpLJ(idx).Sv(MyN) = MyW.SvL(idx, MyN)
            MyW.SpRI(idx).Sv(MyN) = MyW.SvR(idx, MyN)
            MyW.SpRJ(idx).Sv(MyN) = MyW.SvR(idx, MyN)
        Next idx

    End Sub

    ''' <summary>
    ''' Resizes the per-stage arrays of all four springs at every node to hold stages 0 to n.
    ''' </summary>
    Public Sub Redim_WallSoilSprings(ByRef MyW As MOD_WallResults.WallResults, ByVal n As Integer)
        For idx As Integer = 0 To MyW.Nd
            Redim_SoilSpringStages(MyW.SpLI(idx), n)
            Redim_SoilSpringStages(MyW.SpLJ(idx), n)
            Redim_SoilSpringStages(MyW.SpRI(idx), n)
            Redim_SoilSpringStages(MyW.SpRJ(idx), n)
        Next idx
    End Sub

    ''' <summary>
    ''' Preserve keeps values already stored for earlier stages when n grows; when n shrinks,
    ''' entries above n are dropped. n is only read here. Each per-stage array must appear in this
    ''' list, or indexing it at a new stage fails with an out-of-range error.
    ''' </summary>
    Public Sub Redim_SoilSpringStages(ByRef S As MOD_SoilSpringDeepEX.SoilSpring, ByRef n As Integer)
        'IMPORT SoilTypes AS THEY ARE RELEVENT FOR RECALCULATING NEW SPRING VALUES/STIFFNESS VALUES
        ReDim Preserve S.SoilType(0 To n)
        ReDim Preserve S.InitialUndrained(0 To n)
        ReDim Preserve S.SoilIndex(0 To n)
        ReDim Preserve S.LayerIndex(0 To n)
        ReDim Preserve S.k(0 To n)
        ReDim Preserve S.Ko(0 To n)
        ReDim Preserve S.e50(0 To n)
        ReDim Preserve S.Fr(0 To n)
        ReDim Preserve S.c(0 To n)
        ReDim Preserve S.Kx(0 To n)
        ReDim Preserve S.gT(0 To n)
        ReDim Preserve S.gD(0 To n)
        ReDim Preserve S.Kur(0 To n)
        ReDim Preserve S.b(0 To n)
        ReDim Preserve S.bA(0 To n)
        ReDim Preserve S.bP(0 To n)
        ReDim Preserve S.IsActive(0 To n)
        ReDim Preserve S.IsSubmerged(0 To n)
        ReDim Preserve S.R(0 To n)
        ReDim Preserve S.Rmin(0 To n)
        ReDim Preserve S.R0(0 To n)
        ReDim Preserve S.Rmax(0 To n)
        ReDim Preserve S.Sa(0 To n)
        ReDim Preserve S.SaNoFriction(0 To n)
        ReDim Preserve S.So(0 To n)
        ReDim Preserve S.Sp(0 To n)
        ReDim Preserve S.Sv(0 To n)
        ReDim Preserve S.Sht(0 To n)
        ReDim Preserve S.tf(0 To n)
        ReDim Preserve S.tfDES(0 To n)
        ReDim Preserve S.tfTension(0 To n)
        ReDim Preserve S.tfTensionDES(0 To n)
        ReDim Preserve S.x(0 To n)
        ReDim Preserve S.x0(0 To n)
        ReDim Preserve S.xMin(0 To n)
        ReDim Preserve S.xMax(0 To n)
        ReDim Preserve S.OCR(0 To n)
        ReDim Preserve S.Bond(0 To n)
        ReDim Preserve S.Tshear_A(0 To n)
        ReDim Preserve S.Tshear_P(0 To n)

    End Sub

#End Region

    ''' <summary>
    ''' Runs the deadman wall adjustment once per stage with a single soil code object. Depth
    ''' adjustment is fixed off and the bending strength is fixed at 1.0 for every call.
    ''' </summary>
    Public Sub ExamineDeadManWallSafetyFactors(ByRef DS As MOD_DesignSection.DesignSection,
                                               ByVal OptionAdjustMomentsB As Boolean,
                                               ByRef MyB As MOD_BoringClass.Boring,
                                               ByRef SoilCodeIndex1 As Integer,
                                               ByRef SoilCodeCase1 As Integer,
                                               ByRef EchoString As String,
                                               ByRef MySpaceS As String,
                                               ByRef UseSpringsB As Boolean,
                                               ByRef OptRecordXML As Boolean,
                                               ByRef MySoils As List(Of MODsoils.Soil),
                                               ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim MySC As New MOD_SoilCodes.General_SoilCode()
        Dim DepthAdjust As Boolean = False
        Dim BendingStr As Double = 1.0 ' / bending strength
        Dim AdjustOnlyMoments As Boolean = OptionAdjustMomentsB
        ' Case 0 is reset once before the loop. Each stage then refreshes MySC through
        ' Return_TempUserCode before DeadManWallAdjust uses it.
        MySC.ResetCases(0)
        Dim NstageOUT As Integer = DS.GetNumberOfStages
        ' The loop includes the value GetNumberOfStages returns as its last stage.
        For STA As Integer = 0 To NstageOUT
            DS.Return_TempUserCode(STA, SoilCodeIndex1, MySC)
            DeadManWallAdjust(STA, DS, OptionAdjustMomentsB, MyB, MySC, SoilCodeCase1, DepthAdjust, BendingStr, EchoString, UseSpringsB, MySpaceS, OptRecordXML, MySoils, P3)
        Next STA

    End Sub


End Module

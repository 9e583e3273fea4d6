' Renders finite-element results of a 2D soil section onto a GDI+ Graphics surface: colour fills,
' deformed meshes, yield markers, displacement arrows, water-table lines, legends and section
' profiles. CalculateMinMax scans the active triangles in TriangleList and stores a range per
' field in public fields. DrawTriangle, the legends in DrawFEMresults and the arrow and
' deformation scales all read those ranges, so CalculateMinMax must run after TriangleList is
' filled and before drawing. RESULT_VISIBLE selects one field for both the fill and the legend.
' getColor maps a value within its range onto a blue-cyan-green-yellow-red ramp, and every
' model-to-screen mapping flips the vertical axis using MyG.Ymax.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.StartPanel
Imports TriangleNet
Imports MathNet.Numerics.Statistics
Public Class FEM_Plotter
    ''' <summary>
    ''' Selects the field that DrawTriangle fills and that DrawFEMresults shows in the legend. It is
    ''' compared with the RES_ constants below, and also with the literals 3, 5 and 6, which equal
    ''' RES_SIGMAXX, RES_SIGMAZZ_EFF and RES_SHEAR_T.
    ''' </summary>
    Public RESULT_VISIBLE As Integer = RES_NONE
    ''' <summary>
    ''' Passed as ShowFrame by DrawFEMresults and DrawFEMresultsStruct, so it switches both the mesh
    ''' outlines and the ID labels drawn with them.
    ''' </summary>
    Public MESH_VISIBLE As Boolean
    ''' <summary>
    ''' Codes for RESULT_VISIBLE. RES_NONE, RES_s3, RES_s1_plus_s3 and RES_s1_minus_s3 have no
    ''' branch in DrawTriangle or DrawFEMresults, so selecting them draws only frames, labels and
    ''' arrows.
    ''' </summary>
    Public Const RES_NONE As Integer = 0
    Public Const RES_DX As Integer = 1
    Public Const RES_DZ As Integer = 2
    Public Const RES_SIGMAXX As Integer = 3
    Public Const RES_SIGMAZZ_TOT As Integer = 4
    Public Const RES_SIGMAZZ_EFF As Integer = 5
    Public Const RES_SHEAR_T As Integer = 6
    Public Const RES_WATER_U As Integer = 7
    Public Const RES_WATER_H As Integer = 8
    Public Const RES_DEFORMATION As Integer = 9
    Public Const RES_YIELDEDELEMENTS As Integer = 10
    Public Const RES_WATER_EXCESPOREPRESSURE As Integer = 11
    Public Const RES_Qx As Integer = 12
    Public Const RES_Qy As Integer = 13
    Public Const RES_Qabs As Integer = 14
    Public Const RES_s1 As Integer = 14
    Public Const RES_s3 As Integer = 15
    Public Const RES_s1_plus_s3 As Integer = 16
    Public Const RES_s1_minus_s3 As Integer = 17
    Public Const RES_abs_DU As Integer = 18
    Public Const RES_lodeAngle As Integer = 19
    Public Const Res_failureRatio As Integer = 20

    ''' <summary>
    ''' 0 draws no arrows, 1 draws total-displacement arrows at each vertex, 2 draws only the
    ''' horizontal component and 3 only the vertical one. DISP_ARROW_SHOWVALS adds the rounded
    ''' magnitude and the length unit to each arrow.
    ''' </summary>
    Public DISP_ARR0WS_TYPE As Integer = 0
    Public DISP_ARROW_SHOWVALS As Boolean
    ''' <summary>
    ''' When set, DrawFEMresults writes the c-phi factor of safety above the middle of the model.
    ''' Unless the stage's AnalysisType_FEM is 2, it writes a not-calculated note instead.
    ''' </summary>
    Public Show_CiPhi As Boolean = False
    Public NODEIDS_VISIBLE As Boolean = False
    Public ELEIDS_VISIBLE As Boolean = False
    ''' <summary>
    ''' Length, in model units, at which the largest displacement bound is drawn in deformed plots.
    ''' Each deformed outline multiplies displacements by scaleCoef divided by the largest of uxMax,
    ''' |uxMin|, uzMax and |uzMin|.
    ''' </summary>
    Public scaleCoef As Double = 5
    Public currentNsection As Integer = -1
    Public currentStageCur As Integer = -1

    ''' <summary>
    ''' Soil result triangles drawn by DrawFEMresults and read by CalculateMinMax and
    ''' plotSectionResults. Triangles whose active flag is False are skipped by every method that
    ''' reads this list.
    ''' </summary>
    Public TriangleList As New List(Of ResultTriangle)
    ''' <summary>
    ''' Gravity-wall results. Each entry has its own active flag and TriangleList. Only
    ''' DrawFEMresultsStruct draws them, and CalculateMinMax does not include them in any range.
    ''' </summary>
    Public gravityWallList As New List(Of resultGravityWall)
    ''' <summary>
    ''' Colour-scale ranges filled by CalculateMinMax. They feed getColor, the legend labels, the
    ''' deformation scale and the arrow lengths, so stale values produce wrong colours and scales
    ''' rather than errors.
    ''' </summary>
    Public SxxMin As Double, SzzMin As Double, SzztotMin As Double, SxzMin As Double, uMin As Double, uMax As Double, uxMin As Double, uzMin As Double
    Public SxxMax As Double, SzzMax As Double, SzztotMax As Double, SxzMax As Double, uxMax As Double, uzMax As Double
    Public HeadMin As Double, HeadMax As Double, PressureMin As Double, PressureMax As Double, PexcesMin As Double, PexcesMax As Double
    Public qxMin As Double, qyMin As Double, qabsMin As Double
    Public qxMax As Double, qyMax As Double, qabsMax As Double
    Public lodeAngleMin As Double, lodeAngleMax As Double


    ''' <summary>
    ''' Resets every range to the sentinels 10000 (min) and -10000 (max), then widens each range
    ''' with the vertex values of every active triangle. With no active triangle the sentinels
    ''' remain, and a field whose values all exceed 10000 keeps 10000 as its minimum. DS, StageCur
    ''' and url are read only for the dynamic case at the end. Call this again whenever TriangleList
    ''' or its values change, before any drawing.
    ''' </summary>
    Friend  Sub CalculateMinMax(ByRef DS As DesignSection, ByRef StageCur As Integer, ByRef url As String)
        SxxMin = 10000
        SzzMin = 10000
        SzztotMin = 10000
        SxzMin = 10000
        SxxMax = -10000
        SzzMax = -10000
        SzztotMax = -10000
        SxzMax = -10000

        uxMin = 10000
        uzMin = 10000
        uMin = 10000
        uxMax = -10000
        uzMax = -10000
        uMax = -10000

        HeadMin = 10000
        HeadMax = -10000
        PressureMin = 10000
        PressureMax = -10000
        PexcesMin = 10000
        PexcesMax = -10000


        qxMin = 10000
        qyMin = 10000
        qabsMin = 10000
        qxMax = -10000
        qyMax = -10000
        qabsMax = -10000
        lodeAngleMin = 10000
        lodeAngleMax = -10000
        ' Stresses are scanned over entries 0 to 2. Displacements, excess pressure, Lode angle,
        ' head, pressure and flow are scanned over entries 0 to 3, although DrawTriangle colours
        ' only entries 0 to 2.
        For i = 0 To TriangleList.Count - 1
            If TriangleList(i).active Then
                SxxMin = Math.Min(SxxMin, Math.Min(TriangleList(i).Sxx(0), Math.Min(TriangleList(i).Sxx(1), TriangleList(i).Sxx(2))))
                SzzMin = Math.Min(SzzMin, Math.Min(TriangleList(i).Szz(0), Math.Min(TriangleList(i).Szz(1), TriangleList(i).Szz(2))))
                SzztotMin = Math.Min(SzztotMin, Math.Min(TriangleList(i).Szztot(0), Math.Min(TriangleList(i).Szztot(1), TriangleList(i).Szztot(2))))
                SxzMin = Math.Min(SxzMin, Math.Min(TriangleList(i).Sxz(0), Math.Min(TriangleList(i).Sxz(1), TriangleList(i).Sxz(2))))

                SxxMax = Math.Max(SxxMax, Math.Max(TriangleList(i).Sxx(0), Math.Max(TriangleList(i).Sxx(1), TriangleList(i).Sxx(2))))
                SzzMax = Math.Max(SzzMax, Math.Max(TriangleList(i).Szz(0), Math.Max(TriangleList(i).Szz(1), TriangleList(i).Szz(2))))
                SzztotMax = Math.Max(SzztotMax, Math.Max(TriangleList(i).Szztot(0), Math.Max(TriangleList(i).Szztot(1), TriangleList(i).Szztot(2))))
                SxzMax = Math.Max(SxzMax, Math.Max(TriangleList(i).Sxz(0), Math.Max(TriangleList(i).Sxz(1), TriangleList(i).Sxz(2))))

                uxMin = Math.Min(uxMin, Math.Min(Math.Min(TriangleList(i).ux(3), TriangleList(i).ux(2)), Math.Min(TriangleList(i).ux(0), TriangleList(i).ux(1))))
                uzMin = Math.Min(uzMin, Math.Min(Math.Min(TriangleList(i).uz(3), TriangleList(i).uz(2)), Math.Min(TriangleList(i).uz(0), TriangleList(i).uz(1))))
                ' uMin and uMax are built from the magnitude sqrt(ux² + uz²) of each entry, and
                ' they bound the RES_abs_DU fill. Example: ux = 0.003 and uz = -0.004 give 0.005.
                uMin = Math.Min(uMin, Math.Min(Math.Min(Math.Sqrt(TriangleList(i).uz(3) ^ 2 + TriangleList(i).ux(3) ^ 2), Math.Sqrt(TriangleList(i).uz(2) ^ 2 + TriangleList(i).ux(2) ^ 2)), Math.Min(Math.Sqrt(TriangleList(i).uz(0) ^ 2 + TriangleList(i).ux(0) ^ 2), Math.Sqrt(TriangleList(i).uz(1) ^ 2 + TriangleList(i).ux(1) ^ 2))))
                uMax = Math.Max(uMax, Math.Max(Math.Max(Math.Sqrt(TriangleList(i).uz(3) ^ 2 + TriangleList(i).ux(3) ^ 2), Math.Sqrt(TriangleList(i).uz(2) ^ 2 + TriangleList(i).ux(2) ^ 2)), Math.Max(Math.Sqrt(TriangleList(i).uz(0) ^ 2 + TriangleList(i).ux(0) ^ 2), Math.Sqrt(TriangleList(i).uz(1) ^ 2 + TriangleList(i).ux(1) ^ 2))))
                uxMax = Math.Max(uxMax, Math.Max(Math.Max(TriangleList(i).ux(3), TriangleList(i).ux(2)), Math.Max(TriangleList(i).ux(0), TriangleList(i).ux(1))))
                uzMax = Math.Max(uzMax, Math.Max(Math.Max(TriangleList(i).uz(3), TriangleList(i).uz(2)), Math.Max(TriangleList(i).uz(0), TriangleList(i).uz(1))))

                PexcesMax = Math.Max(PexcesMax, Math.Max(Math.Max(TriangleList(i).Pexces(3), TriangleList(i).Pexces(2)), Math.Max(TriangleList(i).Pexces(0), TriangleList(i).Pexces(1))))
                PexcesMin = Math.Min(PexcesMin, Math.Min(Math.Min(TriangleList(i).Pexces(3), TriangleList(i).Pexces(2)), Math.Min(TriangleList(i).Pexces(0), TriangleList(i).Pexces(1))))


                lodeAngleMax = Math.Max(lodeAngleMax, Math.Max(Math.Max(TriangleList(i).lodeAngle(3), TriangleList(i).lodeAngle(2)), Math.Max(TriangleList(i).lodeAngle(0), TriangleList(i).lodeAngle(1))))
                lodeAngleMin = Math.Min(lodeAngleMin, Math.Min(Math.Min(TriangleList(i).lodeAngle(3), TriangleList(i).lodeAngle(2)), Math.Min(TriangleList(i).lodeAngle(0), TriangleList(i).lodeAngle(1))))

                ' Head, pore-pressure and flow ranges come only from triangles flagged
                ' activeWater. These are the same triangles that the RES_WATER_U and RES_WATER_H
                ' fills paint.
                If TriangleList(i).activeWater Then
                    HeadMax = Math.Max(HeadMax, Math.Max(Math.Max(TriangleList(i).Head(3), TriangleList(i).Head(2)), Math.Max(TriangleList(i).Head(0), TriangleList(i).Head(1))))
                    HeadMin = Math.Min(HeadMin, Math.Min(Math.Min(TriangleList(i).Head(3), TriangleList(i).Head(2)), Math.Min(TriangleList(i).Head(0), TriangleList(i).Head(1))))

                    PressureMax = Math.Max(PressureMax, Math.Max(Math.Max(TriangleList(i).Pressure(3), TriangleList(i).Pressure(2)), Math.Max(TriangleList(i).Pressure(0), TriangleList(i).Pressure(1))))
                    PressureMin = Math.Min(PressureMin, Math.Min(Math.Min(TriangleList(i).Pressure(3), TriangleList(i).Pressure(2)), Math.Min(TriangleList(i).Pressure(0), TriangleList(i).Pressure(1))))

                    qxMax = Math.Max(qxMax, Math.Max(Math.Max(TriangleList(i).qx(3), TriangleList(i).qx(2)), Math.Max(TriangleList(i).qx(0), TriangleList(i).qx(1))))
                    qxMin = Math.Min(qxMin, Math.Min(Math.Min(TriangleList(i).qx(3), TriangleList(i).qx(2)), Math.Min(TriangleList(i).qx(0), TriangleList(i).qx(1))))
                    qyMax = Math.Max(qyMax, Math.Max(Math.Max(TriangleList(i).qy(3), TriangleList(i).qy(2)), Math.Max(TriangleList(i).qy(0), TriangleList(i).qy(1))))
                    qyMin = Math.Min(qyMin, Math.Min(Math.Min(TriangleList(i).qy(3), TriangleList(i).qy(2)), Math.Min(TriangleList(i).qy(0), TriangleList(i).qy(1))))
                    qabsMax = Math.Max(qabsMax, Math.Max(Math.Max(TriangleList(i).qabs(3), TriangleList(i).qabs(2)), Math.Max(TriangleList(i).qabs(0), TriangleList(i).qabs(1))))
                    qabsMin = Math.Min(qabsMin, Math.Min(Math.Min(TriangleList(i).qabs(3), TriangleList(i).qabs(2)), Math.Min(TriangleList(i).qabs(0), TriangleList(i).qabs(1))))


                End If
                ' Where a range's bounds are equal, its maximum is raised by 0.001. For
                ' displacements this keeps the deformation-scale and arrow divisors above zero: if
                ' every ux and uz is 0, uxMax and uzMax become 0.001 and the deformation scale
                ' becomes scaleCoef / 0.001. Stress and pressure ranges are not widened here;
                ' getColor handles a zero range itself.
                If HeadMin = HeadMax Then HeadMax += 0.001
                If uxMin = uxMax Then uxMax += 0.001
                If uzMin = uzMax Then uzMax += 0.001
                If qxMin = qxMax Then qxMax += 0.001
                If qyMin = qyMax Then qyMax += 0.001
                If qabsMin = qabsMax Then qabsMax += 0.001
                If lodeAngleMin = lodeAngleMax Then lodeAngleMax += 0.001
            End If
        Next

        ' For a dynamic stage (AnalysisType_FEM 3) with a current time step, the ranges are
        ' widened again with extremes read through femInteractorSYS from url. The stress array
        ' holds the minima of Sxx, Szz, Sxz and excess pressure at 0 to 3 and the matching maxima
        ' at 4 to 7. The displacement array holds the minima of ux, uz and |u| at 0 to 2 and their
        ' maxima at 3 to 5. Szztot, head, pressure, flow and Lode angle are left unchanged. And
        ' evaluates both conditions even when the first is False.
        If DS.Stages(StageCur).AnalysisType_FEM = 3 And DS.Stages(StageCur).currentDtIndex > -1 Then
            Dim MaxMinStress(7) As Double
            DS.femInteractorSYS.ImportMaxMinStressDyna(url, StageCur, MaxMinStress)
            SxxMin = Math.Min(SxxMin, MaxMinStress(0))
            SzzMin = Math.Min(SzzMin, MaxMinStress(1))
            SxzMin = Math.Min(SxzMin, MaxMinStress(2))
            PexcesMin = Math.Min(PexcesMin, MaxMinStress(3))
            SxxMax = Math.Max(SxxMax, MaxMinStress(4))
            SzzMax = Math.Max(SzzMax, MaxMinStress(5))
            SxzMax = Math.Max(SxzMax, MaxMinStress(6))
            PexcesMax = Math.Max(PexcesMax, MaxMinStress(7))

            Dim MaxMinDisp(5) As Double
            DS.femInteractorSYS.ImportMaxMinDispDyna(url, StageCur, DS, MaxMinDisp)
            uxMin = Math.Min(uxMin, MaxMinDisp(0))
            uzMin = Math.Min(uzMin, MaxMinDisp(1))
            uMin = Math.Min(uMin, MaxMinDisp(2))
            uxMax = Math.Max(uxMax, MaxMinDisp(3))
            uzMax = Math.Max(uzMax, MaxMinDisp(4))
            uMax = Math.Max(uMax, MaxMinDisp(5))

        End If

    End Sub
    ''' <summary>
    ''' Draws one active triangle in three layers. First comes a colour fill for the field chosen by
    ''' RESULT_VISIBLE, or instead a deformed outline or a yield marker. Next come the optional
    ''' frame and ID labels, and last the optional displacement arrows at the three vertices.
    ''' Colours and scales come from the ranges set by CalculateMinMax. Xo and Zo give the pixel
    ''' origin of the plot, and MyG supplies the model window and the scales.
    ''' </summary>
    Friend Sub DrawTriangle(ByRef T As ResultTriangle, ByRef MyPen As Pen, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As ProjectInformation, Optional ByVal ShowFrame As Boolean = True)
        If Not T.active Then Exit Sub
        Dim TrianC(2) As Point
        ' N0
        TrianC(0).X = Xo + (T.Nodei.X - MyG.Xmin) * MyG.ScaleX
        ' Model to screen: x maps to Xo + (x - Xmin)·ScaleX, and the vertical axis is flipped as
        ' Zo + (Ymax - y)·ScaleY because screen Y grows downward. Example: Xo = 50, Xmin = 0,
        ' ScaleX = 10 and x = 2 give 70; Zo = 20, Ymax = 10, ScaleY = 10 and y = 4 give 80.
        ' Assigning to a Point rounds to whole pixels.
        TrianC(0).Y = Zo + (MyG.Ymax - T.Nodei.Y) * MyG.ScaleY

        ' R0
        TrianC(1).X = Xo + (T.nodej.X - MyG.Xmin) * MyG.ScaleX
        TrianC(1).Y = Zo + (MyG.Ymax - T.nodej.Y) * MyG.ScaleY

        ' R1
        TrianC(2).X = Xo + (T.nodek.X - MyG.Xmin) * MyG.ScaleX
        TrianC(2).Y = Zo + (MyG.Ymax - T.nodek.Y) * MyG.ScaleY

        Dim GPTriangle As New Drawing2D.GraphicsPath

        Dim TrianCC As Point = New Point
        ' Pixel centroid of the triangle, used for the element ID label and as the centre of the
        ' yield marker.
        TrianCC.X = (TrianC(0).X + TrianC(1).X + TrianC(2).X) / 3
        TrianCC.Y = (TrianC(0).Y + TrianC(1).Y + TrianC(2).Y) / 3

        ' Pixel height and width of the bounding box. The yield marker's size is taken from the
        ' smaller of the two.
        Dim Mdy As Integer = (Math.Max(Math.Max(TrianC(0).Y, TrianC(1).Y), TrianC(2).Y) - Math.Min(Math.Min(TrianC(0).Y, TrianC(1).Y), TrianC(2).Y))
        Dim Mdx As Integer = (Math.Max(Math.Max(TrianC(0).X, TrianC(1).X), TrianC(2).X) - Math.Min(Math.Min(TrianC(0).X, TrianC(1).X), TrianC(2).X))
        ' A triangle with two vertices on the same pixel has no visible area, so it is skipped
        ' entirely, including its frame, labels and arrows. And binds tighter than Or, so each
        ' vertex pair is compared as a unit.
        If TrianC(0).X = TrianC(1).X And TrianC(0).Y = TrianC(1).Y Or TrianC(0).X = TrianC(2).X And TrianC(0).Y = TrianC(2).Y Or TrianC(2).X = TrianC(1).X And TrianC(2).Y = TrianC(1).Y Then GPTriangle.Dispose() : Exit Sub
        ' When all three vertices share a pixel column (or, three lines below, a pixel row), one
        ' vertex is moved by one pixel so the path still encloses some area for the gradient
        ' brush.
        If TrianC(0).X = TrianC(1).X And TrianC(0).X = TrianC(2).X Then TrianC(1).X += 1
        Dim SurfX As Drawing2D.PathGradientBrush
        Dim brMyColors As Color()
        If TrianC(0).Y = TrianC(1).Y And TrianC(0).Y = TrianC(2).Y Then TrianC(1).Y += 1
        GPTriangle.AddLines(TrianC)
        GPTriangle.CloseFigure()
        ' Every fill branch follows the same pattern. A PathGradientBrush covers the triangle
        ' path, with one surround colour per vertex in path order and a centre colour taken from
        ' the mean of the three values, which approximates a linear variation across the element.
        ' Any exception is swallowed and the triangle stays unfilled; this includes Color.FromArgb
        ' rejecting a channel for a value beyond its range. With reverse set, the range maximum
        ' maps to blue; ux and |u| pass False, so their maximum maps to red.
        If RESULT_VISIBLE = 3 Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.Sxx(0), SxxMin, SxxMax, True), getColor(T.Sxx(1), SxxMin, SxxMax, True), getColor(T.Sxx(2), SxxMin, SxxMax, True)}
                SurfX.CenterColor = getColor((T.Sxx(0) + T.Sxx(1) + T.Sxx(2)) / 3, SxxMin, SxxMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = 5 Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.Szz(0), SzzMin, SzzMax, True), getColor(T.Szz(1), SzzMin, SzzMax, True), getColor(T.Szz(2), SzzMin, SzzMax, True)}
                SurfX.CenterColor = getColor((T.Szz(0) + T.Szz(1) + T.Szz(2)) / 3, SzzMin, SzzMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = 6 Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.Sxz(0), SxzMin, SxzMax, True), getColor(T.Sxz(1), SxzMin, SxzMax, True), getColor(T.Sxz(2), SxzMin, SxzMax, True)}
                SurfX.CenterColor = getColor((T.Sxz(0) + T.Sxz(1) + T.Sxz(2)) / 3, SxzMin, SxzMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_DX Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.ux(0), uxMin, uxMax, False), getColor(T.ux(1), uxMin, uxMax, False), getColor(T.ux(2), uxMin, uxMax, False)}
                SurfX.CenterColor = getColor((T.ux(0) + T.ux(1) + T.ux(2)) / 3, uxMin, uxMax, False)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_DZ Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.uz(0), uzMin, uzMax, True), getColor(T.uz(1), uzMin, uzMax, True), getColor(T.uz(2), uzMin, uzMax, True)}
                SurfX.CenterColor = getColor((T.uz(0) + T.uz(1) + T.uz(2)) / 3, uzMin, uzMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_abs_DU Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(Math.Sqrt(T.uz(0) ^ 2 + T.ux(0) ^ 2), uMin, uMax, False), getColor(Math.Sqrt(T.uz(1) ^ 2 + T.ux(1) ^ 2), uMin, uMax, False), getColor(Math.Sqrt(T.uz(2) ^ 2 + T.ux(2) ^ 2), uMin, uMax, False)}
                SurfX.CenterColor = getColor((Math.Sqrt(T.uz(0) ^ 2 + T.ux(0) ^ 2) + Math.Sqrt(T.uz(1) ^ 2 + T.ux(1) ^ 2) + Math.Sqrt(T.uz(2) ^ 2 + T.ux(2) ^ 2)) / 3, uMin, uMax, False)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_WATER_U Then
            Try
                ' Pore pressure and head are filled only in activeWater triangles, the same
                ' triangles whose values formed PressureMin/Max and HeadMin/Max.
                If T.activeWater Then
                    SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                    brMyColors = New Color() {getColor(T.Pressure(0), PressureMin, PressureMax, True), getColor(T.Pressure(1), PressureMin, PressureMax, True), getColor(T.Pressure(2), PressureMin, PressureMax, True)}
                    SurfX.CenterColor = getColor((T.Pressure(0) + T.Pressure(1) + T.Pressure(2)) / 3, PressureMin, PressureMax, True)
                    SurfX.SurroundColors = brMyColors
                    g.FillPath(SurfX, GPTriangle)
                End If
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_WATER_H Then
            Try
                If T.activeWater Then
                    SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                    brMyColors = New Color() {getColor(T.Head(0), HeadMin, HeadMax, True), getColor(T.Head(1), HeadMin, HeadMax, True), getColor(T.Head(2), HeadMin, HeadMax, True)}
                    SurfX.CenterColor = getColor((T.Head(0) + T.Head(1) + T.Head(2)) / 3, HeadMin, HeadMax, True)
                    SurfX.SurroundColors = brMyColors
                    g.FillPath(SurfX, GPTriangle)
                End If
            Catch ex As Exception

            End Try

        ElseIf RESULT_VISIBLE = RES_SIGMAZZ_TOT Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.Szztot(0), SzztotMin, SzztotMax, True), getColor(T.Szztot(1), SzztotMin, SzztotMax, True), getColor(T.Szztot(2), SzztotMin, SzztotMax, True)}
                SurfX.CenterColor = getColor((T.Szztot(0) + T.Szztot(1) + T.Szztot(2)) / 3, SzztotMin, SzztotMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_Qx Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.qx(0), qxMin, qxMax, True), getColor(T.qx(1), qxMin, qxMax, True), getColor(T.qx(2), qxMin, qxMax, True)}
                SurfX.CenterColor = getColor((T.qx(0) + T.qx(1) + T.qx(2)) / 3, qxMin, qxMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_Qy Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.qy(0), qyMin, qyMax, True), getColor(T.qy(1), qyMin, qyMax, True), getColor(T.qy(2), qyMin, qyMax, True)}
                SurfX.CenterColor = getColor((T.qy(0) + T.qy(1) + T.qy(2)) / 3, qyMin, qyMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_Qabs Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.qabs(0), qabsMin, qabsMax, True), getColor(T.qabs(1), qabsMin, qabsMax, True), getColor(T.qabs(2), qabsMin, qabsMax, True)}
                SurfX.CenterColor = getColor((T.qabs(0) + T.qabs(1) + T.qabs(2)) / 3, qabsMin, qabsMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_lodeAngle Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.lodeAngle(0), lodeAngleMin, lodeAngleMax, True), getColor(T.lodeAngle(1), lodeAngleMin, lodeAngleMax, True), getColor(T.lodeAngle(2), lodeAngleMin, lodeAngleMax, True)}
                SurfX.CenterColor = getColor((T.lodeAngle(0) + T.lodeAngle(1) + T.lodeAngle(2)) / 3, lodeAngleMin, lodeAngleMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = Res_failureRatio Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                ' Failure ratio uses the fixed range 0 to 1 rather than a range from
                ' CalculateMinMax. Example: 0.5 gives R = 510, which is pure green.
                brMyColors = New Color() {getColor(T.failRatio(0), 0, 1, True), getColor(T.failRatio(1), 0, 1, True), getColor(T.failRatio(2), 0, 1, True)}
                SurfX.CenterColor = getColor((T.failRatio(0) + T.failRatio(1) + T.failRatio(2)) / 3, 0, 1, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        ElseIf RESULT_VISIBLE = RES_DEFORMATION Then
            ' Deformed outline: cc turns displacement into model length so that the largest bound
            ' is drawn scaleCoef units long. Example: scaleCoef = 5 and a largest bound of 0.02
            ' give cc = 250, so a node with ux = 0.01 moves 2.5 units right. The outline is drawn
            ' in light grey without a fill, and the undeformed frame is drawn over it later when
            ' ShowFrame is set.
            Dim cc As Double = scaleCoef / Math.Max(Math.Max(uxMax, Math.Abs(uxMin)), Math.Max(uzMax, Math.Abs(uzMin)))
            'N0
            TrianC(0).X = Xo + ((T.Nodei.X + cc * T.ux(0)) - MyG.Xmin) * MyG.ScaleX
            TrianC(0).Y = Zo + (MyG.Ymax - (T.Nodei.Y + cc * T.uz(0))) * MyG.ScaleY

            ' R0
            TrianC(1).X = Xo + ((T.nodej.X + cc * T.ux(1)) - MyG.Xmin) * MyG.ScaleX
            TrianC(1).Y = Zo + (MyG.Ymax - (T.nodej.Y + cc * T.uz(1))) * MyG.ScaleY

            ' R1
            TrianC(2).X = Xo + ((T.nodek.X + cc * T.ux(2)) - MyG.Xmin) * MyG.ScaleX
            TrianC(2).Y = Zo + (MyG.Ymax - (T.nodek.Y + cc * T.uz(2))) * MyG.ScaleY
            Dim GPTrianglex As New Drawing2D.GraphicsPath
            GPTrianglex.AddLines(TrianC)
            GPTrianglex.CloseFigure()
            g.DrawPath(Pens.LightGray, GPTrianglex)
        ElseIf RESULT_VISIBLE = RES_YIELDEDELEMENTS Then
            ' Yield marker: state codes 1 to 5 map to the same five colours, in the same order,
            ' that DrawYieldingTable lists. The circle is filled with the colour chosen for entry
            ' 0 of state.
            If T.isYielding Then
                Dim MyBrush(2) As Brush
                For k = 0 To 2
                    If T.state(k) = 1 Then
                        MyBrush(k) = Brushes.DarkRed
                    End If
                    If T.state(k) = 2 Then
                        MyBrush(k) = Brushes.Aquamarine
                    End If
                    If T.state(k) = 3 Then
                        MyBrush(k) = Brushes.Blue
                    End If
                    If T.state(k) = 4 Then
                        MyBrush(k) = Brushes.Yellow
                    End If
                    If T.state(k) = 5 Then
                        MyBrush(k) = Brushes.Magenta
                    End If
                Next
                Try
                    ' The diameter is 30% of the smaller bounding-box side, truncated, and the
                    ' circle is centred on the centroid. Example: Mdx = 40 and Mdy = 20 give R =
                    ' 6, drawn from the centroid minus 3 pixels. An exception from the drawing
                    ' calls, such as when no brush was chosen for entry 0, only skips the marker.
                    Dim R As Integer = CInt(Int(0.3 * Math.Min(Mdx, Mdy)))
                    Dim Rx As Integer = CInt(Int(TrianCC.X - R / 2))
                    Dim Ry As Integer = CInt(Int(TrianCC.Y - R / 2))
                    g.FillEllipse(MyBrush(0), Rx, Ry, R, R)
                    g.DrawEllipse(Pens.Black, Rx, Ry, R, R)
                Catch ex As Exception

                End Try
            End If
        ElseIf RESULT_VISIBLE = RES_WATER_EXCESPOREPRESSURE Then
            Try
                SurfX = New Drawing2D.PathGradientBrush(GPTriangle)
                brMyColors = New Color() {getColor(T.Pexces(0), PexcesMin, PexcesMax, True), getColor(T.Pexces(1), PexcesMin, PexcesMax, True), getColor(T.Pexces(2), PexcesMin, PexcesMax, True)}
                SurfX.CenterColor = getColor((T.Pexces(0) + T.Pexces(1) + T.Pexces(2)) / 3, PexcesMin, PexcesMax, True)
                SurfX.SurroundColors = brMyColors
                g.FillPath(SurfX, GPTriangle)
            Catch ex As Exception

            End Try
        End If
        ' SurfX is assigned only in the fill branches; the other branches leave it Nothing, so a
        ' brush is disposed only when one was created.
        If SurfX IsNot Nothing Then SurfX.Dispose()

        ' The frame is drawn with the caller's pen after the fill, so it stays on top. Node IDs
        ' sit just below each vertex, and the idl, idm and idn labels sit at the midpoints of
        ' edges i-j, j-k and k-i.
        If ShowFrame Then
            g.DrawPath(MyPen, GPTriangle)
            If ELEIDS_VISIBLE Then
                Dim drawFont As New System.Drawing.Font("Arial", 8)
                Dim drawBrush As New System.Drawing.SolidBrush(Color.SlateGray)
                g.DrawString(T.triangleid, drawFont, drawBrush, TrianCC.X, TrianCC.Y - 5)
                drawFont.Dispose()
                drawBrush.Dispose()
            End If
            If NODEIDS_VISIBLE Then
                Dim drawFont As New System.Drawing.Font("Arial", 8)
                Dim drawBrush As New System.Drawing.SolidBrush(Color.DarkGreen)
                g.DrawString(T.Nodei.ID, drawFont, drawBrush, TrianC(0).X, TrianC(0).Y + 5)
                g.DrawString(T.nodej.ID, drawFont, drawBrush, TrianC(1).X, TrianC(1).Y + 5)
                g.DrawString(T.nodek.ID, drawFont, drawBrush, TrianC(2).X, TrianC(2).Y + 5)

                g.DrawString(T.idl, drawFont, drawBrush, (TrianC(0).X + TrianC(1).X) / 2, (TrianC(0).Y + TrianC(1).Y) / 2 + 5)
                g.DrawString(T.idm, drawFont, drawBrush, (TrianC(1).X + TrianC(2).X) / 2, (TrianC(1).Y + TrianC(2).Y) / 2 + 5)
                g.DrawString(T.idn, drawFont, drawBrush, (TrianC(0).X + TrianC(2).X) / 2, (TrianC(2).Y + TrianC(0).Y) / 2 + 5)
                drawFont.Dispose()
                drawBrush.Dispose()
            End If
        End If

        ' Total-displacement arrows, skipped at any vertex whose displacement is zero. The length
        ' is 30 pixels times the magnitude over the largest absolute ux or uz bound. The angle
        ' Atan2(-uz, ux) negates uz because screen Y points down. Example: ux = 0.01, uz = -0.01
        ' with a largest bound of 0.02 give R ≈ 21.2 pixels at 45°, pointing down and right. The
        ' point passed to DrawLeader lies R pixels from the vertex in that direction.
        If DISP_ARR0WS_TYPE = 1 Then
            Dim AA As String = ""
            Dim MyFont As Font = MyFontSmall
            If Math.Sqrt((T.ux(0)) ^ 2 + (T.uz(0)) ^ 2) <> 0 Then
                If DISP_ARROW_SHOWVALS = True Then AA = Math.Round(Math.Sqrt((T.ux(0)) ^ 2 + (T.uz(0)) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                Dim R As Double = 30 * Math.Sqrt((T.ux(0)) ^ 2 + (T.uz(0)) ^ 2) / Math.Max(Math.Max(Math.Abs(uzMax), Math.Abs(uzMin)), Math.Max(Math.Abs(uxMax), Math.Abs(uxMin)))
                Dim FI As Double = Math.Atan2(-((T.uz(0))), (T.ux(0)))

                DrawLeader(g, (TrianC(0).X) + R * Math.Cos(FI), (TrianC(0).Y) + R * Math.Sin(FI), R, FI, 8, 0, AA, Pens.Red, MyFont)
            End If
            If Math.Sqrt((T.ux(1)) ^ 2 + (T.uz(1)) ^ 2) <> 0 Then
                If DISP_ARROW_SHOWVALS = True Then AA = Math.Round(Math.Sqrt((T.ux(1)) ^ 2 + (T.uz(1)) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                Dim R As Double = 30 * Math.Sqrt((T.ux(1)) ^ 2 + (T.uz(1)) ^ 2) / Math.Max(Math.Max(Math.Abs(uzMax), Math.Abs(uzMin)), Math.Max(Math.Abs(uxMax), Math.Abs(uxMin)))
                Dim FI As Double = Math.Atan2(-((T.uz(1))), (T.ux(1)))
                DrawLeader(g, (TrianC(1).X) + R * Math.Cos(FI), (TrianC(1).Y) + R * Math.Sin(FI), R, FI, 8, 0, AA, Pens.Red, MyFont)
            End If
            If Math.Sqrt((T.ux(2)) ^ 2 + (T.uz(2)) ^ 2) <> 0 Then
                If DISP_ARROW_SHOWVALS = True Then AA = Math.Round(Math.Sqrt((T.ux(2)) ^ 2 + (T.uz(2)) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                Dim R As Double = 30 * Math.Sqrt((T.ux(2)) ^ 2 + (T.uz(2)) ^ 2) / Math.Max(Math.Max(Math.Abs(uzMax), Math.Abs(uzMin)), Math.Max(Math.Abs(uxMax), Math.Abs(uxMin)))
                Dim FI As Double = Math.Atan2(-((T.uz(2))), (T.ux(2)))
                DrawLeader(g, (TrianC(2).X) + R * Math.Cos(FI), (TrianC(2).Y) + R * Math.Sin(FI), R, FI, 8, 0, AA, Pens.Red, MyFont)
            End If

        ElseIf DISP_ARR0WS_TYPE = 2 Then
            Dim AA As String = ""
            Dim MyFont As Font = MyFontSmall
            ' Horizontal-only arrows: Atan2(0, ux) is 0 for positive ux and π for negative ux. The
            ' length is scaled by the largest absolute ux bound alone, so the largest horizontal
            ' movement gets 30 pixels.
            If T.ux(0) <> 0 Then
                If DISP_ARROW_SHOWVALS = True Then AA = Math.Round(Math.Sqrt((T.ux(0)) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                Dim R As Double = 30 * Math.Sqrt((T.ux(0)) ^ 2) / Math.Max(Math.Abs(uxMax), Math.Abs(uxMin))
                Dim FI As Double = Math.Atan2(0, (T.ux(0)))

                DrawLeader(g, (TrianC(0).X) + R * Math.Cos(FI), (TrianC(0).Y) + R * Math.Sin(FI), R, FI, 8, 0, AA, Pens.Red, MyFont)
            End If
            If T.ux(1) <> 0 Then
                If DISP_ARROW_SHOWVALS = True Then AA = Math.Round(Math.Sqrt((T.ux(1)) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                Dim R As Double = 30 * Math.Sqrt((T.ux(1)) ^ 2) / Math.Max(Math.Abs(uxMax), Math.Abs(uxMin))
                Dim FI As Double = Math.Atan2(0, (T.ux(1)))
                DrawLeader(g, (TrianC(1).X) + R * Math.Cos(FI), (TrianC(1).Y) + R * Math.Sin(FI), R, FI, 8, 0, AA, Pens.Red, MyFont)
            End If
            If T.ux(2) <> 0 Then
                If DISP_ARROW_SHOWVALS = True Then AA = Math.Round(Math.Sqrt((T.ux(2)) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                Dim R As Double = 30 * Math.Sqrt((T.ux(2)) ^ 2) / Math.Max(Math.Abs(uxMax), Math.Abs(uxMin))
                Dim FI As Double = Math.Atan2(0, (T.ux(2)))
                DrawLeader(g, (TrianC(2).X) + R * Math.Cos(FI), (TrianC(2).Y) + R * Math.Sin(FI), R, FI, 8, 0, AA, Pens.Red, MyFont)
            End If

        ElseIf DISP_ARR0WS_TYPE = 3 Then
            Dim AA As String = ""
            Dim MyFont As Font = MyFontSmall
            ' Vertical-only arrows: Atan2(-uz, 0) is -π/2 (up on screen) for positive uz and π/2
            ' (down) for negative uz. The length is scaled by the largest absolute uz bound alone.
            If T.uz(0) <> 0 Then
                If DISP_ARROW_SHOWVALS = True Then AA = Math.Round(Math.Sqrt((T.uz(0)) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                Dim R As Double = 30 * Math.Sqrt((T.uz(0)) ^ 2) / Math.Max(Math.Abs(uzMax), Math.Abs(uzMin))
                Dim FI As Double = Math.Atan2(-((T.uz(0))), 0)

                DrawLeader(g, (TrianC(0).X) + R * Math.Cos(FI), (TrianC(0).Y) + R * Math.Sin(FI), R, FI, 8, 0, AA, Pens.Red, MyFont)
            End If
            If T.uz(1) <> 0 Then
                If DISP_ARROW_SHOWVALS = True Then AA = Math.Round(Math.Sqrt((T.uz(1)) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                Dim R As Double = 30 * Math.Sqrt((T.uz(1)) ^ 2) / Math.Max(Math.Abs(uzMax), Math.Abs(uzMin))
                Dim FI As Double = Math.Atan2(-((T.uz(1))), 0)
                DrawLeader(g, (TrianC(1).X) + R * Math.Cos(FI), (TrianC(1).Y) + R * Math.Sin(FI), R, FI, 8, 0, AA, Pens.Red, MyFont)
            End If
            If T.uz(2) <> 0 Then
                If DISP_ARROW_SHOWVALS = True Then AA = Math.Round(Math.Sqrt((T.uz(2)) ^ 2), 3) & " " & Project3D.GeneralInfo.UnitD
                Dim R As Double = 30 * Math.Sqrt((T.uz(2)) ^ 2) / Math.Max(Math.Abs(uzMax), Math.Abs(uzMin))
                Dim FI As Double = Math.Atan2(-((T.uz(2))), 0)
                DrawLeader(g, (TrianC(2).X) + R * Math.Cos(FI), (TrianC(2).Y) + R * Math.Sin(FI), R, FI, 8, 0, AA, Pens.Red, MyFont)
            End If

        End If
        GPTriangle.Dispose()

    End Sub
    ''' <summary>
    ''' Draws, as a 3-pixel dark blue line, the segment where the pressure in PressureUn is zero
    ''' inside one active triangle. The endpoints come from isolineWaterTableInTriangle in model
    ''' units and are mapped to pixels as in DrawTriangle. CloseFigure on two points only retraces
    ''' the segment, and fewer than two points draw nothing.
    ''' </summary>
    Friend  Sub DrawWatertable(ByRef T As ResultTriangle, ByRef MyPen As Pen, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As ProjectInformation, Optional ByVal ShowFrame As Boolean = True)
        If Not T.active Then Exit Sub

        Dim xp As New List(Of Double)
        Dim yp As New List(Of Double)
        Dim GP As New Drawing2D.GraphicsPath
        Dim WTpen As New Pen((Color.DarkBlue), 3)
        If isolineWaterTableInTriangle(T, xp, yp) Then
            If xp.Count > 1 Then
                Dim p2(xp.Count - 1) As Point
                For i = 0 To xp.Count - 1
                    p2(i).X = Xo + (xp(i) - MyG.Xmin) * MyG.ScaleX
                    p2(i).Y = Zo + (MyG.Ymax - (yp(i))) * MyG.ScaleY
                Next
                GP.AddLines(p2)
                GP.CloseFigure()
                g.DrawPath(WTpen, GP)
            End If
        End If
        GP.Dispose()
        WTpen.Dispose()
    End Sub
    ''' <summary>
    ''' Finds where the zero line of a linearly varying PressureUn crosses the triangle's edges, and
    ''' appends those points to xp and yp without duplicates. It returns False when all three values
    ''' are equal or all lie strictly on one side of zero. Otherwise it returns True, even if no
    ''' point was added. The zero line is first written as x = const, y = const or y = a·x + c, then
    ''' intersected with edges i-j, j-k and k-i. No return type is declared, so the Boolean is
    ''' returned as Object.
    ''' </summary>
    Friend  Function isolineWaterTableInTriangle(ByVal T As ResultTriangle, ByRef xp As List(Of Double), ByRef yp As List(Of Double))
        Dim Ni As Double = T.Nodei.X
        Dim Nj As Double = T.nodej.X
        Dim Nk As Double = T.nodek.X
        Dim Ni1 As Double = T.Nodei.Y
        Dim Nj1 As Double = T.nodej.Y
        Dim Nk1 As Double = T.nodek.Y
        Dim Ui As Double = T.PressureUn(0)
        Dim Uj As Double = T.PressureUn(1)
        Dim Uk As Double = T.PressureUn(2)
        Dim Uwater As Double = 0

        ' These exits also keep every later pressure division nonzero. The Ui = Uk branch divides
        ' by Uj - Uk, which cannot be zero because the all-equal case has already returned, and
        ' the other branches divide by Ui - Uk, which is nonzero once Ui = Uk has been handled.
        If Ui = Uj And Uj = Uk Then Return False
        If Ui > Uwater And Uj > Uwater And Uk > Uwater Then Return False
        If Ui < Uwater And Uj < Uwater And Uk < Uwater Then Return False
        ' 1 mia tomi kai 2 idia xronica
        Dim Aij As Double
        Dim Bij As Double
        Dim Cij As Double
        Dim Dij As Double
        ' Ui = Uk: the zero line is parallel to edge i-k and passes through the point on edge k-j
        ' at fraction Aij = (0 - Uk)/(Uj - Uk) from k; that point's x is Cij and its y is Dij.
        ' Example: i(0,0), j(2,0), k(0,2) with Ui = Uk = -1 and Uj = 1 give Aij = 0.5. Edge i-k is
        ' vertical, so the zero line is x = 1, which meets edge i-j at (1,0) and edge j-k at
        ' (1,1).
        If Ui = Uk Then
            Aij = (Uwater - Uk) / (Uj - Uk)
            If Ni = Nk Then
                Cij = Nk - Aij * Nk + Aij * Nj
                LineToLineIntersec(Ni, Ni1, Nj, Nj1, Cij, xp, yp)
                LineToLineIntersec(Nj, Nj1, Nk, Nk1, Cij, xp, yp)
                LineToLineIntersec(Nk, Nk1, Ni, Ni1, Cij, xp, yp)
                Return True
            ElseIf Ni1 = Nk1 Then
                Dij = Nk1 - Aij * Nk1 + Aij * Nj1
                Cij = 0
                LineToLineIntersec(Ni, Ni1, Nj, Nj1, Cij, Dij, xp, yp)
                Cij = 0
                LineToLineIntersec(Nj, Nj1, Nk, Nk1, Cij, Dij, xp, yp)
                Cij = 0
                LineToLineIntersec(Nk, Nk1, Ni, Ni1, Cij, Dij, xp, yp)
                Return True
            Else
                ' Otherwise the zero line takes the slope of edge i-k, and Cij1 is the intercept c
                ' = y - slope·x that makes it pass through the point on edge k-j.
                Dim edgeSlope As Double
                Dim Cij1 As Double
                edgeSlope = (Ni1 - Nk1) / (Ni - Nk)
                Cij1 = -(Ni1 - Nk1) / (Ni - Nk) * (Nk - Aij * Nk + Aij * Nj) + Nk1 - Aij * Nk1 + Aij * Nj1
                LineToLineIntersec(Ni, Ni1, Nj, Nj1, edgeSlope, Cij1, xp, yp)
                LineToLineIntersec(Nj, Nj1, Nk, Nk1, edgeSlope, Cij1, xp, yp)
                LineToLineIntersec(Nk, Nk1, Ni, Ni1, edgeSlope, Cij1, xp, yp)
                Return True
            End If
        ElseIf Uj = Uk Then
            Bij = (Uwater - Uk) / (Ui - Uk)
            If Nj = Nk Then 'NJ = NK
                Dim Dijx As Double
                Dijx = Nk - Bij * Nk + Bij * Ni
                LineToLineIntersec(Ni, Ni1, Nj, Nj1, Dijx, xp, yp)
                LineToLineIntersec(Nj, Nj1, Nk, Nk1, Dijx, xp, yp)
                LineToLineIntersec(Nk, Nk1, Ni, Ni1, Dijx, xp, yp)
                Return True
            ElseIf Nj1 = Nk1 Then
                Dim Dijx As Double
                Dijx = Nk1 - Bij * Nk1 + Bij * Ni1
                Cij = 0
                LineToLineIntersec(Ni, Ni1, Nj, Nj1, Cij, Dijx, xp, yp)
                Cij = 0
                LineToLineIntersec(Nj, Nj1, Nk, Nk1, Cij, Dijx, xp, yp)
                Cij = 0
                LineToLineIntersec(Nk, Nk1, Ni, Ni1, Cij, Dijx, xp, yp)
                Return True
            Else
                Dim edgeSlope As Double
                Dim Cij2 As Double
                edgeSlope = (Nj1 - Nk1) / (Nj - Nk)
                Cij2 = -(Nj1 - Nk1) / (Nj - Nk) * (Nk - Bij * Nk + Bij * Ni) + Nk1 - Bij * Nk1 + Bij * Ni1
                LineToLineIntersec(Ni, Ni1, Nj, Nj1, edgeSlope, Cij2, xp, yp)
                LineToLineIntersec(Nj, Nj1, Nk, Nk1, edgeSlope, Cij2, xp, yp)
                LineToLineIntersec(Nk, Nk1, Ni, Ni1, edgeSlope, Cij2, xp, yp)
                Return True
            End If
        Else
            ' General case: any point is Nk + s(Ni - Nk) + t(Nj - Nk). Setting the interpolated
            ' pressure to zero fixes s in terms of t, which leaves the zero line as x = BB2 +
            ' t·AA2 and y = BB21 + t·AA21.
            Dim AA2 As Double = ((Ni - Nk) * (Uk - Uj)) / (Ui - Uk) + (Nj - Nk)
            Dim BB2 As Double = Nk - ((Uk - Uwater) * (Ni - Nk)) / (Ui - Uk)
            Dim AA21 As Double = ((Ni1 - Nk1) * (Uk - Uj)) / (Ui - Uk) + (Nj1 - Nk1)
            Dim BB21 As Double = Nk1 - ((Uk - Uwater) * (Ni1 - Nk1)) / (Ui - Uk)

            ' AA2 = 0 makes x constant (the vertical line x = BB2), and AA21 = 0 makes y constant.
            ' Otherwise t is eliminated, giving slope AA3 = AA21/AA2 and intercept BB3.
            If AA2 = 0 Then
                Dim Cij3 As Double = BB2
                LineToLineIntersec(Ni, Ni1, Nj, Nj1, Cij3, xp, yp)
                LineToLineIntersec(Nj, Nj1, Nk, Nk1, Cij3, xp, yp)
                LineToLineIntersec(Nk, Nk1, Ni, Ni1, Cij3, xp, yp)

                Return True
            ElseIf AA21 = 0 Then
                Dim Dij1 As Double = BB21
                Cij = 0
                LineToLineIntersec(Ni, Ni1, Nj, Nj1, Cij, Dij1, xp, yp)
                Cij = 0
                LineToLineIntersec(Nj, Nj1, Nk, Nk1, Cij, Dij1, xp, yp)
                Cij = 0
                LineToLineIntersec(Nk, Nk1, Ni, Ni1, Cij, Dij1, xp, yp)
                Return True

            Else
                Dim AA3 As Double = AA21 / AA2
                Dim BB3 As Double = BB21 - (AA21 * BB2) / AA2
                LineToLineIntersec(Ni, Ni1, Nj, Nj1, AA3, BB3, xp, yp)
                LineToLineIntersec(Nj, Nj1, Nk, Nk1, AA3, BB3, xp, yp)
                LineToLineIntersec(Nk, Nk1, Ni, Ni1, AA3, BB3, xp, yp)
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Intersects the edge (x1,y1)-(x2,y2) with the vertical line x = xo and appends the result
    ''' through checkaddonlynewXY. Coordinates are compared after rounding to 8 decimals to absorb
    ''' floating-point noise. A vertical edge yields both endpoints when it lies on the line and
    ''' nothing otherwise. Any other edge yields one point only when xo lies within its x range,
    ''' with y taken from the edge's own line equation.
    ''' </summary>
    Friend  Sub LineToLineIntersec(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xo As Double, ByRef xi As List(Of Double), ByRef yi As List(Of Double))

        If Math.Round(x2, 8) = Math.Round(x1, 8) Then
            If Math.Round(x2, 8) = Math.Round(xo, 8) Then
                checkaddonlynewXY(xi, yi, x1, y1)
                checkaddonlynewXY(xi, yi, x2, y2)
            End If
        ElseIf Math.Round(xo, 8) >= Math.Round(Math.Min(x1, x2), 8) AndAlso Math.Round(xo, 8) <= Math.Round(Math.Max(x1, x2), 8) Then
            If Math.Round(y2, 8) = Math.Round(y1, 8) Then
                checkaddonlynewXY(xi, yi, xo, y1)
            Else
                Dim ax As Double = (y2 - y1) / (x2 - x1)
                Dim bx As Double = y1 - x1 * (y2 - y1) / (x2 - x1)
                checkaddonlynewXY(xi, yi, xo, ax * xo + bx)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Intersects the edge with the line y = a·x + c, comparing values after rounding to 8
    ''' decimals. A vertical edge is evaluated at its x, and the point is kept when y lies within
    ''' the edge's y range. A horizontal edge with a = 0 yields both endpoints when its y equals c.
    ''' An edge with the same slope yields both endpoints when it has the same intercept, and
    ''' nothing otherwise. A crossing edge yields the meeting point when that point's x lies within
    ''' the edge.
    ''' </summary>
    Friend  Sub LineToLineIntersec(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef a As Double, ByRef c As Double, ByRef xi As List(Of Double), ByRef yi As List(Of Double))
        Dim x As Double
        Dim y As Double
        If Math.Round(x2, 8) = Math.Round(x1, 8) Then
            x = x1
            y = a * x1 + c
            If (Math.Round(y, 8) >= Math.Round(Math.Min(y1, y2), 8)) And (Math.Round(y, 8) <= Math.Round(Math.Max(y1, y2), 8)) Then
                xi.Add(x)
                yi.Add(y)
                checkaddonlynewXY(xi, yi, x, y)
                Exit Sub
            End If
        ElseIf (Math.Round(y2, 8) = Math.Round(y1, 8)) And (Math.Round(a, 8) = 0) Then
            If Math.Round(y1 - x1 * (y2 - y1) / (x2 - x1), 8) = Math.Round(c, 8) Then
                checkaddonlynewXY(xi, yi, x1, y1)
                checkaddonlynewXY(xi, yi, x2, y2)
                Exit Sub
            End If
        Else
            Dim ax As Double = (y2 - y1) / (x2 - x1)
            Dim bx As Double = y1 - x1 * (y2 - y1) / (x2 - x1)
            If Math.Round(a, 8) = Math.Round(ax, 8) Then
                If Math.Round(c, 8) = Math.Round(bx, 8) Then
                    checkaddonlynewXY(xi, yi, x1, y1)
                    checkaddonlynewXY(xi, yi, x2, y2)
                    Exit Sub
                End If
            Else
                ' Solving a·x + c = ax·x + bx gives x = (bx - c)/(a - ax), and y is a·x + c at
                ' that x. Example: edge (2,0)-(0,2) has ax = -1 and bx = 2, and the line y = x (a
                ' = 1, c = 0) meets it at x = 1, y = 1.
                x = (bx - c) / (a - ax)
                y = (a * (bx - c)) / (a - ax) + c

                If (Math.Round(x, 8) >= Math.Round(Math.Min(x1, x2), 8)) And (x <= Math.Round(Math.Max(x1, x2), 8)) Then
                    checkaddonlynewXY(xi, yi, x, y)
                    Exit Sub
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends (xp, yp) only when no stored point matches both coordinates after rounding to 8
    ''' decimals. A zero line through a vertex is found on both edges that share it, and this check
    ''' records it once. The scan is linear in the number of stored points.
    ''' </summary>
    Sub checkaddonlynewXY(ByRef xi As List(Of Double), ByRef yi As List(Of Double), ByRef xp As Double, ByRef yp As Double)
        For i = 0 To xi.Count - 1
            If Math.Round(xi(i), 8) = Math.Round(xp, 8) AndAlso Math.Round(yi(i), 8) = Math.Round(yp, 8) Then Exit Sub
        Next
        xi.Add(xp)
        yi.Add(yp)
    End Sub
    ''' <summary>
    ''' Outline renderer for gravity-wall triangles, with no colour fill. When ShowFrame is set it
    ''' draws a black frame with optional ID labels. For RES_DEFORMATION it adds the deformed
    ''' outline in medium aquamarine. The vertex mapping and the centroid follow DrawTriangle.
    ''' </summary>
    Friend  Sub DrawTriangleStructural(ByRef T As ResultTriangle, ByRef MyPen As Pen, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As ProjectInformation, Optional ByVal ShowFrame As Boolean = True)
        If Not T.active Then Exit Sub
        Dim TrianC(2) As Point
        ' N0
        TrianC(0).X = Xo + (T.Nodei.X - MyG.Xmin) * MyG.ScaleX
        TrianC(0).Y = Zo + (MyG.Ymax - T.Nodei.Y) * MyG.ScaleY

        ' R0
        TrianC(1).X = Xo + (T.nodej.X - MyG.Xmin) * MyG.ScaleX
        TrianC(1).Y = Zo + (MyG.Ymax - T.nodej.Y) * MyG.ScaleY

        ' R1
        TrianC(2).X = Xo + (T.nodek.X - MyG.Xmin) * MyG.ScaleX
        TrianC(2).Y = Zo + (MyG.Ymax - T.nodek.Y) * MyG.ScaleY

        Dim GPTriangle As New Drawing2D.GraphicsPath

        Dim TrianCC As Point = New Point
        TrianCC.X = (TrianC(0).X + TrianC(1).X + TrianC(2).X) / 3
        TrianCC.Y = (TrianC(0).Y + TrianC(1).Y + TrianC(2).Y) / 3

        Dim Mdy As Integer = (Math.Max(Math.Max(TrianC(0).Y, TrianC(1).Y), TrianC(2).Y) - Math.Min(Math.Min(TrianC(0).Y, TrianC(1).Y), TrianC(2).Y))
        Dim Mdx As Integer = (Math.Max(Math.Max(TrianC(0).X, TrianC(1).X), TrianC(2).X) - Math.Min(Math.Min(TrianC(0).X, TrianC(1).X), TrianC(2).X))

        GPTriangle.AddLines(TrianC)
        GPTriangle.CloseFigure()

        If ShowFrame Then
            g.DrawPath(Pens.Black, GPTriangle)
            If ELEIDS_VISIBLE Then
                Dim Mybrush As Brush = New System.Drawing.SolidBrush(Color.SlateGray)
                Dim drawFont As New System.Drawing.Font("Arial", 8)
                Dim drawBrush As New System.Drawing.SolidBrush(Color.SlateGray)
                g.DrawString(T.triangleid, drawFont, drawBrush, TrianCC.X, TrianCC.Y - 5)
            End If
            If NODEIDS_VISIBLE Then
                Dim Mybrush As Brush = New System.Drawing.SolidBrush(Color.Black)
                Dim drawFont As New System.Drawing.Font("Arial", 8)
                Dim drawBrush As New System.Drawing.SolidBrush(Color.Black)
                g.DrawString(T.Nodei.ID, drawFont, drawBrush, TrianC(0).X, TrianC(0).Y + 5)
                g.DrawString(T.nodej.ID, drawFont, drawBrush, TrianC(1).X, TrianC(1).Y + 5)
                g.DrawString(T.nodek.ID, drawFont, drawBrush, TrianC(2).X, TrianC(2).Y + 5)


                g.DrawString(T.idl, drawFont, drawBrush, (TrianC(0).X + TrianC(1).X) / 2, (TrianC(0).Y + TrianC(1).Y) / 2 + 5)
                g.DrawString(T.idm, drawFont, drawBrush, (TrianC(1).X + TrianC(2).X) / 2, (TrianC(1).Y + TrianC(2).Y) / 2 + 5)
                g.DrawString(T.idn, drawFont, drawBrush, (TrianC(0).X + TrianC(2).X) / 2, (TrianC(2).Y + TrianC(0).Y) / 2 + 5)
            End If
        End If

        If RESULT_VISIBLE = RES_DEFORMATION Then
            ' Same scale as the soil mesh in DrawTriangle, so wall triangles and soil triangles
            ' deform by the same factor.
            Dim scdraw As Double = scaleCoef / Math.Max(Math.Max(uxMax, Math.Abs(uxMin)), Math.Max(uzMax, Math.Abs(uzMin)))
            TrianC(0).X = Xo + ((T.Nodei.X + scdraw * T.ux(0)) - MyG.Xmin) * MyG.ScaleX
            TrianC(0).Y = Zo + (MyG.Ymax - (T.Nodei.Y + scdraw * T.uz(0))) * MyG.ScaleY

            ' R0
            TrianC(1).X = Xo + ((T.nodej.X + scdraw * T.ux(1)) - MyG.Xmin) * MyG.ScaleX
            TrianC(1).Y = Zo + (MyG.Ymax - (T.nodej.Y + scdraw * T.uz(1))) * MyG.ScaleY

            ' R1
            TrianC(2).X = Xo + ((T.nodek.X + scdraw * T.ux(2)) - MyG.Xmin) * MyG.ScaleX
            TrianC(2).Y = Zo + (MyG.Ymax - (T.nodek.Y + scdraw * T.uz(2))) * MyG.ScaleY
            Dim GPTrianglex As New Drawing2D.GraphicsPath
            GPTrianglex.AddLines(TrianC)
            GPTrianglex.CloseFigure()
            g.DrawPath(Pens.MediumAquamarine, GPTrianglex)
        End If

    End Sub
    ''' <summary>
    ''' Draws a wall's deformed axis for stage stg as an open 4-pixel light grey polyline. Point i
    ''' sits at the wall's x plus width (DrawFEMresults passes half the wall width) and at elevation
    ''' EL(i). Each point is shifted by dx(i, stg) and dz(i, stg) times the same scale used for the
    ''' deformed mesh.
    ''' </summary>
    Friend  Sub DrawWall(ByRef Wall As WallResults, ByRef width As Double, ByRef stg As Integer, ByRef MyPen As Pen, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As ProjectInformation)
        Dim scdraw As Double = scaleCoef / Math.Max(Math.Max(uxMax, Math.Abs(uxMin)), Math.Max(uzMax, Math.Abs(uzMin)))
        Dim PR(Wall.RES.EL.GetUpperBound(0)) As Point
        For i = 0 To Wall.RES.EL.GetUpperBound(0)
            PR(i).X = Xo + (Wall.RES.x + width + scdraw * Wall.dx(i, stg) - MyG.Xmin) * MyG.ScaleX
            PR(i).Y = Zo + (MyG.Ymax - (Wall.RES.EL(i) + scdraw * Wall.dz(i, stg))) * MyG.ScaleY
        Next
        Dim GP As New Drawing2D.GraphicsPath
        GP.AddLines(PR)
        Dim Myp As New Pen(Color.LightGray, 4)
        g.DrawPath(Myp, GP)

    End Sub
    ''' <summary>
    ''' Draws a vertical colour legend of nINT bands starting at (MyX, MyY), MyW pixels wide and
    ''' about MyH tall, with ticks and labels at band tops and the title above. VAL1 labels the top
    ''' and VAL2 the bottom, so callers pass the maximum first. Band colours use the same reverse
    ''' flag as the fills (False for ux and |u|), so the top band matches the colour of the range
    ''' maximum. Any exception is swallowed, which can leave the legend partly drawn.
    ''' </summary>
    Sub DrawShadeMeasur(ByRef g As Graphics, ByRef MyX As Integer, ByRef MyY As Integer, ByRef MyW As Integer, ByRef MyH As Integer, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef nINT As Integer, ByRef myTitle As String, ByRef Fsize As Single, ByRef R1 As Integer, ByRef R2 As Integer, ByRef G1 As Integer, ByRef G2 As Integer, ByRef B1 As Integer, ByRef B2 As Integer, ByVal rounding As Integer)
        Dim MyPen As New Pen(Color.Black)
        Dim Mybrush As New SolidBrush(Color.Red)
        Dim drawFont As New System.Drawing.Font("Arial", Fsize)
        Dim drawBrush As New System.Drawing.SolidBrush(Color.Black)

        Mybrush.Color = Color.FromArgb(R1, G1, B1)

        Dim A As String
        Dim i As Integer
        Dim Y As Integer
        Dim dy As Integer
        Dim X As Integer
        Dim dx As Integer
        Dim dvs As Double = (VAL2 - VAL1) / nINT
        Dim Rdif As Double
        Dim Gdif As Double
        Dim Bdif As Double
        Try
            Dim N1 As Integer = nINT
            X = MyX
            dx = MyW
            Dim dxH As Integer = X + MyW + 5
            Rdif = (R2 - R1) / N1
            Gdif = (G2 - G1) / N1
            Bdif = (B2 - B1) / N1

            ' dy is the band height in whole pixels, rounded when MyH/N1 is not exact, so the
            ' bands may not fill MyH exactly. The bottom label is still placed at MyY + MyH.
            dy = (MyH) / N1

            Dim iii As Integer = 1
            Dim iiii As Integer
            ' Labels are thinned when bands are shorter than 15 pixels: iii is the number of bands
            ' that share one label, capped at 2. Example: MyH = 150 with 10 bands gives dy = 15
            ' and a label on every band. MyH = 100 gives dy = 10, and 15/10 = 1.5 rounds to 2 when
            ' assigned to Integer, so every second band is labelled, starting with the top one.
            If dy < 15 Then
                iii = Math.Min(2, 15 / dy)
            End If
            iiii = iii - 1
            For i = 0 To N1 - 1
                Dim Rn As Integer = R1 + Rdif * i
                Dim Gn As Integer = G1 + Gdif * i
                Dim Bn As Integer = B1 + Bdif * i
                If RESULT_VISIBLE = RES_DX Or RESULT_VISIBLE = RES_abs_DU Then
                    ' Band i gets the value 1 - i/(N1 - 1) on a 0 to 1 scale, so the top band is 1
                    ' and the bottom band is 0. With reverse True, 1 maps to blue and 0 to red;
                    ' with reverse False the order is inverted.
                    Mybrush.Color = getColor(1 - (i / (N1 - 1)), 0, 1, False)
                Else
                    Mybrush.Color = getColor(1 - (i / (N1 - 1)), 0, 1, True)
                End If
                Y = MyY + dy * i
                g.FillRectangle(Mybrush, X, Y, dx, dy)
                g.DrawRectangle(MyPen, X, Y, dx, dy)

                ' Band labels step from VAL1 by (VAL2 - VAL1)/nINT. Example: VAL1 = 100, VAL2 = 0
                ' and nINT = 10 give 100, 90, … 10 at the band tops, and 0 at the bottom edge.
                A = Math.Round(VAL1 + i * dvs, rounding)
                iiii = iiii + 1
                If iiii = iii Then
                    g.DrawString(A, drawFont, drawBrush, dxH, Y - 5)
                    g.DrawLine(MyPen, X + dx, Y, X + dx + 5, Y)
                    iiii = 0
                End If
            Next

            A = Math.Round(VAL2, rounding)
            g.DrawString(A, drawFont, drawBrush, dxH, MyY + MyH - 5)
            g.DrawString(myTitle, drawFont, drawBrush, MyX - 5, MyY - 20)

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Legend for RES_YIELDEDELEMENTS: five 6-pixel circles 12 pixels apart, each followed by its
    ''' text. The colours follow state codes 1 to 5 in the same order that DrawTriangle uses for the
    ''' yield marker.
    ''' </summary>
    Sub DrawYieldingTable(ByRef g As Graphics, ByRef MyX As Integer, ByRef MyY As Integer)
        Dim MyPen As New Pen(Color.Black)
        Dim drawFont As New System.Drawing.Font("Arial", 8)
        Dim drawBrush As New System.Drawing.SolidBrush(Color.Black)
        Dim MyBrush As Brush

        MyBrush = Brushes.DarkRed
        Dim Y As Integer
        Dim dy As Integer = 6
        Dim X As Integer = MyX
        Y = MyY
        g.FillEllipse(MyBrush, X, Y, dy, dy)
        g.DrawEllipse(Pens.Black, X, Y, dy, dy)

        g.DrawString(" Shear Failure", drawFont, drawBrush, X + 5, Y - 5)
        MyBrush = Brushes.Aquamarine
        g.FillEllipse(MyBrush, X, Y + 12, dy, dy)
        g.DrawEllipse(Pens.Black, X, Y + 12, dy, dy)
        g.DrawString(" Tension Failure", drawFont, drawBrush, X + 5, Y + 12 - 5)

        MyBrush = Brushes.Blue
        g.FillEllipse(MyBrush, X, Y + 24, dy, dy)
        g.DrawEllipse(Pens.Black, X, Y + 24, dy, dy)
        g.DrawString(" shear soil hardening", drawFont, drawBrush, X + 5, Y + 24 - 5)

        MyBrush = Brushes.Yellow
        g.FillEllipse(MyBrush, X, Y + 36, dy, dy)
        g.DrawEllipse(Pens.Black, X, Y + 36, dy, dy)
        g.DrawString(" cap hardening", drawFont, drawBrush, X + 5, Y + 36 - 5)

        MyBrush = Brushes.Magenta
        g.FillEllipse(MyBrush, X, Y + 48, dy, dy)
        g.DrawEllipse(Pens.Black, X, Y + 48, dy, dy)
        g.DrawString(" shear+cap soil hardening", drawFont, drawBrush, X + 5, Y + 48 - 5)


    End Sub

    ''' <summary>
    ''' Draws every triangle of each active gravity wall through DrawTriangleStructural. Inactive
    ''' walls are skipped as a whole, and MESH_VISIBLE decides whether frames and ID labels appear.
    ''' </summary>
    Friend  Sub DrawFEMresultsStruct(ByRef DS As DesignSection, ByRef MyStageNo As Integer, ByRef MyPen As Pen, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As ProjectInformation, ByRef legendx As Integer, ByRef legendy As Integer)
        For j = 0 To gravityWallList.Count - 1
            If Not gravityWallList(j).active Then Continue For
            For i = 0 To gravityWallList(j).TriangleList.Count - 1
                DrawTriangleStructural(gravityWallList(j).TriangleList(i), MyPen, g, MyG, Xo, Zo, MyI, MESH_VISIBLE)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Draws a complete soil result view in layers: all triangles (fill, frame and arrows); then
    ''' zero-pressure lines when the stage's water mode is 7; then deformed walls for
    ''' RES_DEFORMATION; then the legend for the current field at (legendx, legendy); and finally
    ''' the optional factor-of-safety text. CalculateMinMax must have run on the same data first,
    ''' because every colour and legend label comes from its ranges.
    ''' </summary>
    Friend  Sub DrawFEMresults(ByRef DS As DesignSection, ByRef MyStageNo As Integer, ByRef MyPen As Pen, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As ProjectInformation, ByRef legendx As Integer, ByRef legendy As Integer, Optional ByVal MyWidth As Integer = 15, Optional ByVal MyHeight As Integer = 150, Optional ByVal MyFontSize As Integer = 8)
        For i = 0 To TriangleList.Count - 1
            DrawTriangle(TriangleList(i), MyPen, g, MyG, Xo, Zo, MyI, MESH_VISIBLE)
        Next

        ' Water-table lines are drawn after all the fills, so no triangle paints over them.
        If DS.Stages(MyStageNo).Water.Mode = 7 Then
            For i = 0 To TriangleList.Count - 1
                DrawWatertable(TriangleList(i), MyPen, g, MyG, Xo, Zo, MyI)
            Next

        End If
        If RESULT_VISIBLE = RES_DEFORMATION Then
            For i As Integer = 0 To DS.femInteractorSYS.walls.Count - 1
                ' Each wall is found in DS.Staging through its WallIndex, and half the wall width
                ' is passed as the x offset of its axis.
                DrawWall(DS.Staging(DS.femInteractorSYS.walls(i).WallIndex).Wres, DS.Staging(DS.femInteractorSYS.walls(i).WallIndex).MyWall.W() / 2, MyStageNo, MyPen, g, MyG, Xo, Zo, MyI)
            Next
        End If
        ' Every legend gets 10 bands (the value of RES_YIELDEDELEMENTS), with the maximum passed
        ' first so it sits at the top. Rounding is 2 decimals for stresses and water fields and 5
        ' for displacements. The zz-stress, pressure, excess-pressure and flow legends show
        ' negated bounds, and the zz legends also clamp the maximum at 0 before negating. Example:
        ' Szztot from -200 to -10 gives a top label of 0 and a bottom label of 200.
        If RESULT_VISIBLE = RES_SIGMAXX Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, SxxMax, SxxMin, RES_YIELDEDELEMENTS, GREEK_Sigma & "'.xx (" & MyI.UnitS & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_SIGMAZZ_TOT Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, -(Math.Max(0, SzztotMax)), -SzztotMin, RES_YIELDEDELEMENTS, GREEK_Sigma & ".zz (" & MyI.UnitS & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_SIGMAZZ_EFF Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, -(Math.Max(0, SzzMax)), -SzzMin, RES_YIELDEDELEMENTS, GREEK_Sigma & "'.zz (" & MyI.UnitS & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_SHEAR_T Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, Math.Max(0, SxzMax), SxzMin, RES_YIELDEDELEMENTS, GREEK_TAU & ".xz (" & MyI.UnitS & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_DX Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, uxMax, uxMin, RES_YIELDEDELEMENTS, "disp ux (" & MyI.UnitD & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 5)
        ElseIf RESULT_VISIBLE = RES_DZ Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, uzMax, uzMin, RES_YIELDEDELEMENTS, "disp uz (" & MyI.UnitD & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 5)
        ElseIf RESULT_VISIBLE = RES_abs_DU Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, uMax, uMin, RES_YIELDEDELEMENTS, "disp ||u|| (" & MyI.UnitD & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 5)
        ElseIf RESULT_VISIBLE = RES_WATER_U Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, -PressureMax, -PressureMin, RES_YIELDEDELEMENTS, "Pressure (" & MyI.UnitS & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_WATER_H Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, HeadMax, HeadMin, RES_YIELDEDELEMENTS, "Head (" & MyI.UnitL & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_WATER_EXCESPOREPRESSURE Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, -PexcesMax, -PexcesMin, RES_YIELDEDELEMENTS, "Excess Pore Pressure (" & MyI.UnitS & ")", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_Qx Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, -qxMax, -qxMin, RES_YIELDEDELEMENTS, "Specific Discharge qx (" & MyI.UnitL & "/day)", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_Qy Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, -qyMax, -qyMin, RES_YIELDEDELEMENTS, "Specific Discharge qy (" & MyI.UnitL & "/day)", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_Qabs Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, -qabsMax, -qabsMin, RES_YIELDEDELEMENTS, "Specific Discharge ||q|| (" & MyI.UnitL & "/day)", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = RES_YIELDEDELEMENTS Then
            DrawYieldingTable(g, legendx, legendy)
        ElseIf RESULT_VISIBLE = RES_lodeAngle Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, lodeAngleMax, lodeAngleMin, RES_YIELDEDELEMENTS, "Lode angle  (rad)", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        ElseIf RESULT_VISIBLE = Res_failureRatio Then
            DrawShadeMeasur(g, legendx, legendy, MyWidth, MyHeight, 1, 0, RES_YIELDEDELEMENTS, "soil failure ratio", MyFontSize, 255, 0, 0, 0, 0, 255, 2)
        End If


        ' The factor-of-safety text is placed at the horizontal middle and at the top of
        ' femInteractorSYS's extent, mapped to pixels as for the mesh. The value itself is printed
        ' only when AnalysisType_FEM is 2.
        Dim draw_font = New System.Drawing.Font("Arial", 16)
        Dim drawBrush As New System.Drawing.SolidBrush(Color.Black)
        If Show_CiPhi Then

            Dim X As Double = (DS.femInteractorSYS.left + DS.femInteractorSYS.right) / 2
            Dim Y As Double = DS.femInteractorSYS.top
            X = Xo + (X - MyG.Xmin) * MyG.ScaleX
            Y = Zo + (MyG.Ymax - Y) * MyG.ScaleY

            If DS.Stages(MyStageNo).AnalysisType_FEM = 2 Then
                g.DrawString("FSc-φ: " & DS.Stages(MyStageNo).FS_FEM_C_PHI, draw_font, drawBrush, X, Y)
            Else
                g.DrawString("FSc-φ: Not calculated.", draw_font, drawBrush, X, Y)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Maps value to a colour on a four-band ramp of 1020 steps (4 × 255): blue to cyan, cyan to
    ''' green, green to yellow, then yellow to red. R is value's position in [min, max] scaled to
    ''' 0–1020, or measured from max when reverse is set, and a zero range is treated as 1. Example:
    ''' min 0, max 1 and value 0.25 give R = 255, cyan; value 0.75 gives R = 765, yellow; with
    ''' reverse, 0.25 gives 765. The parameters are untyped, so the arithmetic is late-bound. Values
    ''' outside the range push a channel past 0–255, and Color.FromArgb then throws.
    ''' </summary>
    Friend  Function getColor(ByVal value, ByVal min, ByVal max, Optional ByVal reverse = False)
        Dim R_max = 1020
        Dim MyColor = New Color
        Dim deffm As Double = max - min
        If deffm = 0 Then deffm = 1
        Dim R = (value - min) * R_max / deffm
        If reverse Then R = (deffm - (value - min)) * R_max / deffm
        If R <= 255 Then
            MyColor = Color.FromArgb(0, Int(R), 255)
        ElseIf R <= 510 Then
            MyColor = Color.FromArgb(0, 255, 255 - Int((R - 255)))
        ElseIf R <= 765 Then
            MyColor = Color.FromArgb(Int((R - 510)), 255, 0)
        Else
            MyColor = Color.FromArgb(255, 255 - Int((R - 765)), 0)
        End If
        Return MyColor
    End Function
    ''' <summary>
    ''' Samples the field selected by c at every section point, taking the first active triangle
    ''' that contains it, then draws the profile. Points outside every active triangle get the value
    ''' 0, so VALUES stays aligned with X and Y. c = 0 only samples and draws nothing.
    ''' </summary>
    Friend  Sub plotSectionResults(ByVal X As List(Of Double), ByVal Y As List(Of Double), ByVal c As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)
        Dim VALUES As New List(Of Double)
        Dim Dx1, Dx2, Dx3, S11, S33, S13 As Double
        ' For each point, the first active triangle that contains it supplies all six outputs of
        ' GetValuesAtPoint, and c picks one: 1 → S33, 2 → S13, 3 → Dx1, 5 → Dx2, 6 → S11, 7 → Dx3,
        ' and 4 → Dx3 + Dx2. Any other nonzero c adds nothing there, so that point also ends up as
        ' 0.
        For i = 0 To X.Count - 1
            For j = 0 To TriangleList.Count - 1
                If TriangleList(j).active Then
                    If TriangleList(j).PointInTriangle(X(i), Y(i)) Then
                        TriangleList(j).GetValuesAtPoint(X(i), Y(i), Dx1, Dx2, Dx3, S11, S33, S13)
                        If c = 0 Then Exit For
                        If c = 1 Then
                            VALUES.Add(S33) 'DX
                        ElseIf c = 2 Then
                            VALUES.Add(S13) 'DZ
                        ElseIf c = 3 Then
                            VALUES.Add(Dx1) 'SIXX
                        ElseIf c = 5 Then
                            VALUES.Add(Dx2) 'SIZZ-EFF
                        ElseIf c = 6 Then
                            VALUES.Add(S11) 'SIXZ
                        ElseIf c = 7 Then
                            VALUES.Add(Dx3) '' SIZZ-TOT
                        ElseIf c = 4 Then
                            VALUES.Add(Dx3 + Dx2) '' SIZZ-TOT
                        End If

                        Exit For

                    End If
                End If
            Next
            If VALUES.Count = i Then VALUES.Add(0)
        Next
        ' maxV is the largest absolute sampled value. An all-zero profile returns here, which
        ' includes points with no containing triangle; this also keeps the 40 / maxV scale finite.
        Dim maxV As Double = -1
        For i = 0 To VALUES.Count - 1
            maxV = Math.Max(Math.Abs(VALUES(i)), maxV)
        Next
        If maxV = 0 Then Exit Sub

        If c = 0 Then
            Exit Sub
        ElseIf c = 1 Then
            ' The scale 40 / maxV draws the largest absolute value 40 pixels from the section
            ' line. Example: maxV = 0.02 and a value of 0.01 give a 20-pixel offset. c = 2 uses
            ' -40 / maxV, drawing on the opposite side. c = 1 and 2 are labelled with the length
            ' unit, the others with the stress unit, all with RoundF + 2 decimals.
            Draw_Along_PointsSingle(X, Y, VALUES, g, MyG, 40 / maxV, Xo, Yo, DrawResultsSettings(RES_YIELDEDELEMENTS).MyFillBrush, DrawResultsSettings(RES_YIELDEDELEMENTS).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitD, True, 50)

        ElseIf c = 2 Then
            Draw_Along_PointsSingle(X, Y, VALUES, g, MyG, -40 / maxV, Xo, Yo, DrawResultsSettings(RES_YIELDEDELEMENTS).MyFillBrush, DrawResultsSettings(RES_YIELDEDELEMENTS).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitD, True, 50)

        ElseIf c = 3 Then
            Draw_Along_PointsSingle(X, Y, VALUES, g, MyG, 40 / maxV, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)
        ElseIf c = 5 Then
            Draw_Along_PointsSingle(X, Y, VALUES, g, MyG, 40 / maxV, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)
        ElseIf c = 6 Then
            Draw_Along_PointsSingle(X, Y, VALUES, g, MyG, 40 / maxV, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)
        ElseIf c = 7 Then
            Draw_Along_PointsSingle(X, Y, VALUES, g, MyG, 40 / maxV, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)
        ElseIf c = 4 Then
            Draw_Along_PointsSingle(X, Y, VALUES, g, MyG, 40 / maxV, Xo, Yo, DrawResultsSettings(0).MyFillBrush, DrawResultsSettings(0).MyPen, 0, Project3D.GeneralInfo.RoundF + 2, Project3D.GeneralInfo.UnitS, True, 50)

        End If

    End Sub

    ''' <summary>
    ''' Draws a filled profile of VALI along the polyline (xi, zi). Each value is offset
    ''' perpendicular to the section by VALI·SCLDraw pixels, and the region between the profile and
    ''' the section is filled with a translucent colour and outlined; optional arrows and
    ''' extreme-value labels follow. Offset shifts both the profile and the base line and is in
    ''' model units, multiplied by the scale, whereas SCLDraw gives pixels per value unit directly.
    ''' The lists must have equal length, and an exception such as one from an empty list is
    ''' swallowed.
    ''' </summary>
    Friend  Sub Draw_Along_PointsSingle(ByVal xi As List(Of Double), ByVal zi As List(Of Double), ByVal VALI As List(Of Double), ByRef g As Graphics, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double, ByVal iR As Integer, ByVal MyUnit As String, Optional ByVal DrawArrowsB As Boolean = False, Optional DXmin As Integer = 100)
        Dim draw_font = New System.Drawing.Font("Arial", 8, FontStyle.Regular)

        Dim drawBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim drawBrushBorder As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim mtrScaleX As Double = MyG.ScaleX
        Dim mtrScaleZ As Double = MyG.ScaleY
        Dim GP As New Drawing2D.GraphicsPath
        Try
            Dim j2 As Integer = VALI.Count - 1
            ' One direction serves the whole profile: FI is the angle FindAnglefromX returns for
            ' the last point relative to the first, plus π/2. The section is therefore treated as
            ' straight.
            Dim AngleNormal As Double = Mod_Math.FindAnglefromX(xi(j2), zi(j2), xi(0), zi(0))
            Dim FI As Double = AngleNormal + Math.PI / 2
            Dim j As Integer = 0
            Dim ydo As Integer = Yo + (MyG.Ymax - zi(j)) * mtrScaleZ + (Offset) * Math.Sin(FI) * mtrScaleZ
            Dim xdo As Integer = Xo + (xi(j) - MyG.Xmin) * mtrScaleX - (Offset) * Math.Cos(FI) * mtrScaleX
            Dim ydi As Integer
            Dim xdi As Integer
            ' First leg of the outline: from the base of point 0 outward, then along the profile
            ' tips. The first segment joins the base of point 0 to its own tip.
            For j = 0 To j2

                ydi = Yo + (MyG.Ymax - zi(j)) * mtrScaleZ + VALI(j) * SCLDraw * Math.Sin(FI) + Offset * Math.Sin(FI) * mtrScaleZ
                xdi = Xo + (xi(j) - MyG.Xmin) * mtrScaleX - VALI(j) * SCLDraw * Math.Cos(FI) - Offset * Math.Cos(FI) * mtrScaleX
                GP.AddLine(xdo, ydo, xdi, ydi)


                xdo = xdi
                ydo = ydi

            Next
            ' Closing legs: from the last tip down to the base of the last point, then back along
            ' the base points in reverse. Each AddLine in the loop joins a base point to itself,
            ' which still adds that point to the path; CloseFigure then returns to the base of
            ' point 0.
            j = j2
            ydo = Yo + (MyG.Ymax - zi(j)) * mtrScaleZ + (Offset) * Math.Sin(FI) * mtrScaleZ
            xdo = Xo + (xi(j) - MyG.Xmin) * mtrScaleX - (Offset) * Math.Cos(FI) * mtrScaleX
            GP.AddLine(xdi, ydi, xdo, ydo)
            For j = 1 To j2 - 1
                ydi = Yo + (MyG.Ymax - zi(j2 - j)) * mtrScaleZ + (Offset) * Math.Sin(FI) * mtrScaleZ
                xdi = Xo + (xi(j2 - j) - MyG.Xmin) * mtrScaleX - (Offset) * Math.Cos(FI) * mtrScaleX
                ydo = Yo + (MyG.Ymax - zi(j2 - j)) * mtrScaleZ + (Offset) * Math.Sin(FI) * mtrScaleZ
                xdo = Xo + (xi(j2 - j) - MyG.Xmin) * mtrScaleX - (Offset) * Math.Cos(FI) * mtrScaleX
                GP.AddLine(xdi, ydi, xdo, ydo)
            Next

            GP.CloseFigure()

            ' The fill transparency level is never below 25, whatever ShowTransparentLevel holds.
            ' It is passed to ReturnColor together with the model flag and the brush colour.
            Dim TempC As Integer = Math.Max(ShowTransparentLevel, 25)
            drawBrush.Color = ReturnColor(ShowTransparentModel, TempC, MyFillBrush.Color)
            g.FillPath(drawBrush, GP)
            g.DrawPath(MyPen, GP)

            If DrawArrowsB Then
                ' Section length in screen pixels. st is the number of points per DXmin pixels.
                ' Example: 101 points over 500 pixels with DXmin = 50 give st = 10, an arrow every
                ' tenth point. With st of 1 or less, every point gets an arrow.
                Dim Ld As Double = Math.Sqrt(((xi(j2) - xi(0)) ^ 2) * mtrScaleX ^ 2 + ((zi(j2) - zi(0)) ^ 2) * mtrScaleZ ^ 2)
                Dim st As Integer = CInt(Math.Max(1.0, (j2 + 1) * DXmin / Ld))

                For j = 0 To j2 Step st
                    ydi = Yo + (MyG.Ymax - zi(j)) * mtrScaleZ + VALI(j) * SCLDraw * Math.Sin(FI) + Offset * Math.Sin(FI) * mtrScaleZ
                    xdi = Xo + (xi(j) - MyG.Xmin) * mtrScaleX - VALI(j) * SCLDraw * Math.Cos(FI) - Offset * Math.Cos(FI) * mtrScaleX
                    ydo = Yo + (MyG.Ymax - zi(j)) * mtrScaleZ + (Offset) * Math.Sin(FI) * mtrScaleZ
                    xdo = Xo + (xi(j) - MyG.Xmin) * mtrScaleX - (Offset) * Math.Cos(FI) * mtrScaleX
                    ' Arrows run from the profile tip to the section base and are skipped where
                    ' the value is zero.
                    If VALI(j) <> 0 Then
                        MODgraphs.Draw_Arrow_FromToGR(g, 1, 5, xdi, ydi, xdo, ydo, "", False, MyPen.Color, MyFontSmall)
                    End If

                Next

            End If

        Catch ex As Exception

        End Try

        ' This runs outside the Try, so the extreme-value labels are still attempted when drawing
        ' the profile failed.
        If Show_MinMax Then
            PlotValuesLocalMaxMin(xi, zi, g, MyG, SCLDraw, Xo, Yo, Offset, VALI, iR, MyUnit)
        End If

    End Sub
    ''' <summary>
    ''' Writes the rounded value and its unit at the profile tip of the largest positive value and
    ''' of the most negative value, using the same perpendicular geometry as
    ''' Draw_Along_PointsSingle. Imin holds the index of the largest value and ImaxV the index of
    ''' the most negative one. minV and maxV start at 0, so an all-positive profile gets only the
    ''' maximum label and an all-negative one only the minimum. Strict comparisons make ties keep
    ''' the first index. Example: values -2, 3, 1 label 3 at index 1 and -2 at index 0.
    ''' </summary>
    Friend  Sub PlotValuesLocalMaxMin(ByVal xi As List(Of Double), ByVal zi As List(Of Double), ByRef g As Graphics, ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef Offset As Double, ByRef VALI As List(Of Double), ByVal iR As Integer, ByRef MyUnit As String)
        Dim j As Integer
        Dim mtrScaleX As Double = MyG.ScaleX
        Dim mtrScaleY As Double = MyG.ScaleY
        Dim ImaxV As Integer = -1
        Dim Imin As Integer = -1
        Dim minV, maxV As Double

        Try
            Dim j2 As Integer = zi.Count - 1
            Dim AngleNormal As Double = Mod_Math.FindAnglefromX(xi(j2), zi(j2), xi(0), zi(0))
            Dim FI As Double = AngleNormal + Math.PI / 2

            For j = 0 To j2
                If VALI(j) > maxV Then
                    maxV = VALI(j)
                    Imin = j
                End If
                If VALI(j) < minV Then
                    minV = VALI(j)
                    ImaxV = j
                End If
            Next

            If ImaxV >= 0 Then
                j = ImaxV
                Dim ydi As Integer = Yo + (MyG.Ymax - zi(j)) * mtrScaleY + VALI(j) * SCLDraw * Math.Sin(FI) + Offset * Math.Sin(FI) * mtrScaleY
                Dim xdi As Integer = Xo + (xi(j) - MyG.Xmin) * mtrScaleX - VALI(j) * SCLDraw * Math.Cos(FI) - Offset * Math.Cos(FI) * mtrScaleX
                Dim txt As String = Math.Round(VALI(j), iR) & MyUnit
                g.DrawString(txt, MyFontSmall, Brushes.Black, xdi, ydi)
            End If
            If Imin >= 0 Then
                j = Imin
                Dim ydi As Integer = Yo + (MyG.Ymax - zi(j)) * mtrScaleY + VALI(j) * SCLDraw * Math.Sin(FI) + Offset * Math.Sin(FI) * mtrScaleY
                Dim xdi As Integer = Xo + (xi(j) - MyG.Xmin) * mtrScaleX - VALI(j) * SCLDraw * Math.Cos(FI) - Offset * Math.Cos(FI) * mtrScaleX
                Dim txt As String = Math.Round(VALI(j), iR) & MyUnit
                g.DrawString(txt, MyFontSmall, Brushes.Black, xdi, ydi)
            End If


        Catch ex As Exception

        End Try
    End Sub


End Class

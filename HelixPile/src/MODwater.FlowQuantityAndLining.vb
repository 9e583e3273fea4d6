' Estimates groundwater seepage flow around one or two retaining walls and works out whether a
' lining plugs the water behind a wall for each stage. CalculateWaterFlows sums vertical flow
' through a row pair of the grid with FlowQuantity and horizontal flow across a column pair with
' FlowQuantityX, then writes the results into the stage records of the design section. The drawing
' routine and the flag-only routine apply the same plugging rule to the WaterIsPlugged flags.
' Check_LiningFieldStresses and Slab_CalculateUbottom read those flags, so the flags must be set
' for a stage before either of them runs.
Imports HelixPile.MOD_Walls
Imports Microsoft.VisualBasic.CompilerServices

Partial Module MODwater

    ''' <summary>
    ''' Works out the flow for stage MyN and stores it in QwaterFlow. It sums vertical flow over the
    ''' column range left of the first wall and the range right of it. It also takes a third flow:
    ''' the range right of the second wall when two walls are used, or otherwise the horizontal flow
    ''' beside the first wall.
    ''' </summary>
    Public Sub CalculateWaterFlows(ByRef MyN As Integer, ByRef PW(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData,
                                   ByRef Ny_A() As Integer, ByRef nxW1 As Integer, ByRef nxW2 As Integer, ByRef nyW As Integer,
                                   ByRef nxW1R As Integer, ByRef nxW2R As Integer, ByRef nyWR As Integer,
                                   ByRef DS As DesignSection)
        Dim Nxx As Integer = PW.GetUpperBound(0)
        Dim Ny As Integer = PW.GetUpperBound(1)
        Dim EndIndexR As Integer
        ' Columns 0 through nxW1 use the grid row pair given by Ny_A for each column.
        Dim QC As Double = FlowQuantity(PW, 0, nxW1, Ny_A)
        EndIndexR = Nxx
        ' With a second wall, the middle range stops at nxW1R so it does not run past that wall
        ' into the outer zone.
        If DS.UseRightWall Then EndIndexR = nxW1R
        Dim QW As Double = FlowQuantity(PW, nxW2, EndIndexR, Ny_A)
        Dim QW2 As Double
        If DS.UseRightWall Then
            QW2 = FlowQuantity(PW, nxW2R, Nxx, Ny_A)
        Else
            ' With one wall, this is the horizontal flow between columns nxW1 and nxW1+1, taken
            ' from row nyW to the bottom row Ny.
            QW2 = FlowQuantityX(PW, nxW1, nxW1 + 1, Ny_A, nyW, Ny)
        End If
        ' Each quantity is multiplied by 3600, so a flow per second becomes a flow per hour.
        Dim QRoofA As Double = QC * 3600
        Dim QRoofB As Double = QW * 3600
        Dim QRoofB2 As Double = QW2 * 3600
        Dim QF As Double = QRoofA

        ' A negative flow counts as zero. For example, QRoofA = -0.36 and QRoofB = 0.72 give QF =
        ' 0 + 0.72 = 0.72.
        QF = Math.Max(QRoofA, 0) + Math.Max(QRoofB, 0)
        DS.Staging(0).S(MyN).QwaterFlow = QF
        If DS.UseRightWall Then
            Dim QFr = Math.Max(QRoofB2, 0)
            DS.Staging(1).S(MyN).QwaterFlow = QFr
        Else
            ' This overwrites the value stored above. It keeps the larger of QF and the size of
            ' the horizontal flow: QF = 0.72 with QRoofB2 = -1.08 stores 1.08.
            DS.Staging(0).S(MyN).QwaterFlow = Math.Max(QF, Math.Abs(QRoofB2))
        End If

    End Sub
    ''' <summary>
    ''' Sums the flow between the node at row Ny_A(k) and the node below it, over each column
    ''' interval from i1 to i2. The head difference, spacing, width and ky are averaged over the two
    ''' columns of each interval. If i2 &lt;= i1 the loop does not run and the result is 0.
    ''' </summary>
    Public Function FlowQuantity(ByRef PW(,) As GroundWaterPoint, ByRef i1 As Integer, ByRef i2 As Integer, Ny_A() As Integer) As Double
        Dim QT As Double
        Dim Q As Double
        Try
            For k = i1 To i2 - 1
                Dim k1 As Integer = k + 1
                'Calculate average gradient:
                Dim i1A = -(PW(k, Ny_A(k)).H - PW(k, Ny_A(k) + 1).H)
                Dim i2A = -(PW(k1, Ny_A(k1)).H - PW(k1, Ny_A(k1) + 1).H)
                Dim iAverage = 0.5 * (i1A + i2A)

                ' Ly is the distance between the two nodes in a column. Dividing the head
                ' difference by Ly later turns it into a hydraulic gradient.
                Dim Ly1 = Math.Sqrt((PW(k, Ny_A(k)).X - PW(k, Ny_A(k) + 1).X) ^ 2 + (PW(k, Ny_A(k)).Y -
                                                                                     PW(k, Ny_A(k) + 1).Y) ^ 2)
                Dim Ly2 = Math.Sqrt((PW(k1, Ny_A(k1)).X - PW(k1, Ny_A(k1) + 1).X) ^ 2 + (PW(k1, Ny_A(k1)).Y -
                                                                                       PW(k1, Ny_A(k1) + 1).Y) ^ 2)
                Dim Ly = 0.5 * (Ly1 + Ly2)
                'Calculate average dx:
                Dim DxT = Math.Sqrt((PW(k, Ny_A(k)).X - PW(k1, Ny_A(k1)).X) ^ 2 + (PW(k, Ny_A(k)).Y -
                                                                                   PW(k1, Ny_A(k1)).Y) ^ 2)
                Dim DxB = Math.Sqrt((PW(k, Ny_A(k) + 1).X - PW(k1, Ny_A(k1) + 1).X) ^ 2 + (PW(k, Ny_A(k) + 1).Y -
                                                                                           PW(k1, Ny_A(k1) + 1).Y) ^ 2)
                ' Dx is the width the flow passes through, taken as the mean of the top and bottom
                ' edges of the cell between columns k and k1.
                Dim Dx = 0.5 * (DxT + DxB)
                Dim KT = (PW(k, Ny_A(k)).ky + PW(k, Ny_A(k) + 1).ky) * 0.5
                Dim KB = (PW(k1, Ny_A(k1)).ky + PW(k1, Ny_A(k1) + 1).ky) * 0.5
                Dim Kaverage = 0.5 * (KT + KB)
                ' This is Darcy flow per interval. For example, Kaverage = 1e-5, iAverage = 0.5,
                ' Dx = 2 and Ly = 1 give Q = 1e-5.
                Q = Kaverage * iAverage * Dx / Ly
                QT += Q
            Next
        Catch ex As Exception
            ' Any failure, such as Ny_A(k)+1 running past the grid bound, makes the whole sum 0
            ' rather than a partial total.
            QT = 0
        End Try
        Return QT
    End Function
    ''' <summary>
    ''' The horizontal counterpart of FlowQuantity. It sums the flow between columns i1 and i2 over
    ''' each row interval from nY1 to nY2, using kx. Ny_A is not read here.
    ''' </summary>
    Public Function FlowQuantityX(ByRef PW(,) As GroundWaterPoint, ByRef i1 As Integer, ByRef i2 As Integer, Ny_A() As Integer, ByRef nY1 As Integer, ByRef nY2 As Integer) As Double
        Dim QT As Double
        Dim Q As Double
        Try
            For k = nY1 To nY2 - 1
                Dim k1 As Integer = k + 1
                'Calculate average gradient:
                Dim i1k = -(PW(i1, k).H - PW(i2, k).H)
                Dim i1k1 = -(PW(i1, k1).H - PW(i2, k1).H)
                Dim iAverage = 0.5 * (i1k + i1k1)

                Dim Ly1 = Math.Sqrt((PW(i1, k).X - PW(i2, k).X) ^ 2 + (PW(i1, k).Y - PW(i2, k).Y) ^ 2)
                Dim Ly2 = Math.Sqrt((PW(i1, k1).X - PW(i2, k1).X) ^ 2 + (PW(i1, k1).Y - PW(i2, k1).Y) ^ 2)
                Dim Ly = 0.5 * (Ly1 + Ly2)
                'Calculate average dx:
                Dim DxL = Math.Sqrt((PW(i1, k).X - PW(i1, k1).X) ^ 2 + (PW(i1, k).Y - PW(i1, k1).Y) ^ 2)
                Dim DxR = Math.Sqrt((PW(i2, k).X - PW(i2, k1).X) ^ 2 + (PW(i2, k).Y - PW(i2, k1).Y) ^ 2)
                Dim Dx = 0.5 * (DxL + DxR)
                Dim Ki2 = (PW(i1, k).kx + PW(i2, k).kx) * 0.5
                Dim Ki1 = (PW(i1, k1).kx + PW(i2, k1).kx) * 0.5
                Dim Kaverage = 0.5 * (Ki2 + Ki1)
                Q = Kaverage * iAverage * Dx / Ly
                QT += Q
            Next
        Catch ex As Exception
            QT = 0
        End Try
        Return QT
    End Function
    ''' <summary>
    ''' Sets the lining plug flags for stage MyN, the same way as Pass_LiningBooleansOnModel. It
    ''' also draws each plugged surface in a thick line with the surface setting at index 1.
    ''' </summary>
    Public Sub Draw_LiningEffectOnModel(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef UseTransparentB As Boolean, ByRef tranLevel As Integer)
        'Examine if the liner plugs the surcharge. If so, put appropriate symbols in!
        On Error GoTo ErrH
        ' The flags are cleared first, so a stage without lining, or one that fails part way, does
        ' not keep flags from an earlier call.
        DS.Staging(0).S(MyN).WaterIsPluggedLeft = False
        DS.Staging(0).S(MyN).WaterIsPluggedRight = False
        If DS.UseRightWall Then
            DS.Staging(1).S(MyN).WaterIsPluggedLeft = False
            DS.Staging(1).S(MyN).WaterIsPluggedRight = False
        End If
        If DS.Staging(0).S(MyN).Water.UseLining = False Then Exit Sub

        Dim ShowWPLeft As Boolean
        Dim ShowWPRight As Boolean
        Dim ShowWPRight2 As Boolean
        Dim TopEl(3) As Double
        Dim WaterEl(3) As Double
        Dim Xw(3) As Double
        Dim i As Integer
        Dim Nmax As Integer = 1
        ' TopEl(0) is the last point of the left surface and TopEl(1) is the first point of the
        ' right surface. These are the two ground levels meeting at the first wall. Indices 2 and
        ' 3 hold the same pair for the second wall.
        TopEl(0) = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y
        TopEl(1) = DS.Staging(0).S(MyN).SurfaceR(0).Y
        If DS.UseRightWall Then
            TopEl(2) = DS.Staging(1).S(MyN).SurfaceL(DS.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).Y
            TopEl(3) = DS.Staging(1).S(MyN).SurfaceR(0).Y
            Nmax = 3
        End If
        Dim PeakY As Integer
        ' Water levels come either from the stage's Z and Zexc values or from the custom surface
        ' at each wall X. Z is used for left sides and Zexc for right sides.
        If DS.Staging(0).S(MyN).Water.UseCustomSurface = False Then
            WaterEl(0) = DS.Staging(0).S(MyN).Water.Z
            WaterEl(1) = DS.Staging(0).S(MyN).Water.Zexc
            If DS.UseRightWall Then
                WaterEl(2) = DS.Staging(1).S(MyN).Water.Z
                WaterEl(3) = DS.Staging(1).S(MyN).Water.Zexc
            End If
        Else
            Xw(0) = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).X
            Xw(1) = DS.Staging(0).S(MyN).SurfaceR(0).X
            If DS.UseRightWall Then
                Xw(2) = DS.Staging(1).S(MyN).SurfaceL(DS.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).X
                Xw(3) = DS.Staging(1).S(MyN).SurfaceR(0).X
            End If
            For i = 0 To Nmax
                ' The custom surface of staging 0 is sampled at all Nmax+1 positions, including
                ' the second wall's positions.
                WaterEl(i) = DS.Staging(0).S(MyN).Water.CustomSurface.Y_Surface(Xw(i))
            Next
        End If
        ' If only setting 0 exists, setting 1 is created here with a magenta pen 4 units wide. The
        ' later calls then always have an index 1 to draw with.
        If DS.SurfaceSettings.GetUpperBound(0) = 0 Then
            ReDim Preserve DS.SurfaceSettings(1)
            DS.SurfaceSettings(1).BackColor = Color.White
            DS.SurfaceSettings(1).ForeColor = Color.Magenta
            DS.SurfaceSettings(1).MarkSize = 0
            DS.SurfaceSettings(1).UseBackColor = False
            DS.SurfaceSettings(1).MarkStyle = 0
            DS.SurfaceSettings(1).UseLine = True
            DS.SurfaceSettings(1).MyPen = New Pen(DS.SurfaceSettings(1).ForeColor, 4)
            DS.SurfaceSettings(1).ShowXvalues = False
            DS.SurfaceSettings(1).ShowYvalues = False
        End If
        DS.SurfaceSettings(1).ForeColor = Color.Magenta
        ' The drawing is offset by half the pen width. The Double result is rounded to fit the
        ' Integer PeakY.
        PeakY = Yo + DS.SurfaceSettings(1).MyPen.Width / 2
        ' Only the lower side can be plugged, and only when the water on that side rises above its
        ' ground level. For example, TopEl(0) = 10, TopEl(1) = 6 and WaterEl(1) = 7 flag the right
        ' side. Equal ground levels flag neither side.
        If TopEl(0) > TopEl(1) Then
            If WaterEl(1) > TopEl(1) Then
                ShowWPRight = True
            End If
        ElseIf TopEl(0) < TopEl(1) Then
            If WaterEl(0) > TopEl(0) Then
                ShowWPLeft = True
            End If
        End If
        If DS.UseRightWall Then
            ' For the second wall only the right side is tested, and only when the ground on its
            ' left is higher.
            If TopEl(2) > TopEl(3) Then
                If WaterEl(3) > TopEl(3) Then ShowWPRight2 = True
            End If
        End If

        If ShowWPLeft Then
            DrawDataSeries(g, Xo, PeakY, DS.SurfaceSettings(1), MyG, DS.Staging(0).S(MyN).SurfaceL, -1, MyFontSmall, 1,
                           UseTransparentB, tranLevel)
        End If
        DS.Staging(0).S(MyN).WaterIsPluggedLeft = ShowWPLeft
        DS.Staging(0).S(MyN).WaterIsPluggedRight = ShowWPRight
        If DS.UseRightWall = False Then
            If ShowWPRight Then
                DrawDataSeries(g, Xo, PeakY, DS.SurfaceSettings(1), MyG, DS.Staging(0).S(MyN).SurfaceR, -1, MyFontSmall,
                               1, UseTransparentB, tranLevel)
            End If
        Else

            DS.Staging(1).S(MyN).WaterIsPluggedRight = ShowWPRight2
            If ShowWPRight2 Then
                DrawDataSeries(g, Xo, PeakY, DS.SurfaceSettings(1), MyG, DS.Staging(1).S(MyN).SurfaceR, -1, MyFontSmall,
                               1, UseTransparentB, tranLevel)
            End If
            ' With two walls, a plug on either side of the first wall also marks the left side of
            ' the second wall as plugged. The surface between the walls is drawn once for this.
            If ShowWPRight OrElse ShowWPLeft Then
                DS.Staging(1).S(MyN).WaterIsPluggedLeft = True
                DrawDataSeries(g, Xo, PeakY, DS.SurfaceSettings(1), MyG, DS.Staging(0).S(MyN).SurfaceR, -1, MyFontSmall,
                               1, UseTransparentB, tranLevel)
            End If
        End If


        Exit Sub
' Any error ends the routine silently. Flags already written stay as they are.
ErrH:
    End Sub
    ''' <summary>
    ''' Calls Pass_LiningBooleansOnModel for stages 0 through GetNumberOfStages inclusive. An error
    ''' in one stage is ignored so the remaining stages are still processed.
    ''' </summary>
    Public Sub Pass_LininingBooleansOnModeL(ByRef DS As DesignSection)
        For i = 0 To DS.GetNumberOfStages
            Try
                Pass_LiningBooleansOnModel(DS, i)
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Applies the same plugging rule as Draw_LiningEffectOnModel without drawing anything. If that
    ''' rule changes, both routines must be changed together so the flags agree.
    ''' </summary>
    Public Sub Pass_LiningBooleansOnModel(ByRef DS As DesignSection,
                                                 ByRef MyN As Integer)
        'Examine if the liner plugs the surcharge. If so, put appropriate symbols in!
        On Error GoTo ErrH
        DS.Staging(0).S(MyN).WaterIsPluggedLeft = False
        DS.Staging(0).S(MyN).WaterIsPluggedRight = False
        If DS.UseRightWall Then
            DS.Staging(1).S(MyN).WaterIsPluggedLeft = False
            DS.Staging(1).S(MyN).WaterIsPluggedRight = False
        End If
        If DS.Staging(0).S(MyN).Water.UseLining = False Then Exit Sub

        Dim ShowWPLeft As Boolean
        Dim ShowWPRight As Boolean
        Dim ShowWPRight2 As Boolean
        Dim TopEl(3) As Double
        Dim WaterEl(3) As Double
        Dim Xw(3) As Double
        Dim i As Integer
        Dim Nmax As Integer = 1
        TopEl(0) = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y
        TopEl(1) = DS.Staging(0).S(MyN).SurfaceR(0).Y
        If DS.UseRightWall Then
            TopEl(2) = DS.Staging(1).S(MyN).SurfaceL(DS.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).Y
            TopEl(3) = DS.Staging(1).S(MyN).SurfaceR(0).Y
            Nmax = 3
        End If
        If DS.Staging(0).S(MyN).Water.UseCustomSurface = False Then
            WaterEl(0) = DS.Staging(0).S(MyN).Water.Z
            WaterEl(1) = DS.Staging(0).S(MyN).Water.Zexc
            If DS.UseRightWall Then
                WaterEl(2) = DS.Staging(1).S(MyN).Water.Z
                WaterEl(3) = DS.Staging(1).S(MyN).Water.Zexc
            End If
        Else
            Xw(0) = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).X
            Xw(1) = DS.Staging(0).S(MyN).SurfaceR(0).X
            If DS.UseRightWall Then
                Xw(2) = DS.Staging(1).S(MyN).SurfaceL(DS.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).X
                Xw(3) = DS.Staging(1).S(MyN).SurfaceR(0).X
            End If
            For i = 0 To Nmax
                WaterEl(i) = DS.Staging(0).S(MyN).Water.CustomSurface.Y_Surface(Xw(i))
            Next
        End If
        If TopEl(0) > TopEl(1) Then
            If WaterEl(1) > TopEl(1) Then
                ShowWPRight = True
            End If
        ElseIf TopEl(0) < TopEl(1) Then
            If WaterEl(0) > TopEl(0) Then
                ShowWPLeft = True
            End If
        End If
        If DS.UseRightWall Then
            If TopEl(2) > TopEl(3) Then
                If WaterEl(3) > TopEl(3) Then ShowWPRight2 = True
            End If
        End If

        DS.Staging(0).S(MyN).WaterIsPluggedLeft = ShowWPLeft
        DS.Staging(0).S(MyN).WaterIsPluggedRight = ShowWPRight
        ' The empty branch means a single wall needs no flags beyond the two set just above.
        If DS.UseRightWall = False Then
        Else
            DS.Staging(1).S(MyN).WaterIsPluggedRight = ShowWPRight2
            If ShowWPRight = True Or ShowWPLeft = True Then
                DS.Staging(1).S(MyN).WaterIsPluggedLeft = True
            End If
        End If

        Exit Sub
ErrH:
    End Sub
    ''' <summary>
    ''' For each side flagged as plugged, this gathers the slab vertical stress, the surcharge
    ''' stress and the excess water pressure at the wall position of stage MyN. The values are held
    ''' in arrays indexed 0 to 3, one entry per side in the same order as TopEl.
    ''' </summary>
    Public Sub Check_LiningFieldStresses(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim N As Integer
        Dim SlabPressure(3) As Double
        Dim QfieldPressure(3) As Double
        Dim WaterEl(3) As Double
        Dim tmpPressure(3) As Double
        Dim Xw(3) As Double, TopEl(3) As Double, Nmax As Integer = 1
        ' gen is the water unit weight converted with the project's ConvG factor.
        Dim gen As Double = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
        Dim HighestStage(3) As Double

        Xw(0) = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).X
        Xw(1) = DS.Staging(0).S(MyN).SurfaceR(0).X
        If DS.UseRightWall Then
            Xw(2) = DS.Staging(1).S(MyN).SurfaceL(DS.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).X
            Xw(3) = DS.Staging(1).S(MyN).SurfaceR(0).X
        End If

        'Calculate new water stages from custom surface:
        TopEl(0) = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y
        TopEl(1) = DS.Staging(0).S(MyN).SurfaceR(0).Y
        If DS.UseRightWall Then
            TopEl(2) = DS.Staging(1).S(MyN).SurfaceL(DS.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).Y
            TopEl(3) = DS.Staging(1).S(MyN).SurfaceR(0).Y
            Nmax = 3
        End If
        If DS.Staging(0).S(MyN).Water.UseCustomSurface = False Then
            WaterEl(0) = DS.Staging(0).S(MyN).Water.Z
            WaterEl(1) = DS.Staging(0).S(MyN).Water.Zexc
            If DS.UseRightWall Then
                WaterEl(2) = DS.Staging(1).S(MyN).Water.Z
                WaterEl(3) = DS.Staging(1).S(MyN).Water.Zexc
            End If
        Else
            Xw(0) = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).X
            Xw(1) = DS.Staging(0).S(MyN).SurfaceR(0).X
            If DS.UseRightWall Then
                Xw(2) = DS.Staging(1).S(MyN).SurfaceL(DS.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).X
                Xw(3) = DS.Staging(1).S(MyN).SurfaceR(0).X
            End If
            For N = 0 To Nmax
                WaterEl(N) = DS.Staging(0).S(MyN).Water.CustomSurface.Y_Surface(Xw(N))
            Next
        End If
        'end calculate new water stages from custom surface

        If DS.Staging(0).S(MyN).WaterIsPluggedLeft Then
            ' Slab stress uses the first soil code and the slabs of P3 at the wall X and ground
            ' level.
            SlabPressure(0) =
                Slab_VerticalStressAtXZ(MyN, Xw(0), TopEl(0), DS, SoilCodes(0), P3.Slabs)
            QfieldPressure(0) = QfieldSuchargesAtX(MyN, Xw(0), DS.Surcharges)
            HighestStage(0) = Math.Max(WaterEl(0), WaterEl(1))
            ' The higher of the two water levels at the wall, minus the ground level, times gen,
            ' floored at zero. For example, levels 8 and 7, ground 6 and gen 9.81 give (8 - 6) *
            ' 9.81 = 19.62.
            tmpPressure(0) = Math.Max((HighestStage(0) - TopEl(0)) * gen, 0)
        End If
        If DS.Staging(0).S(MyN).WaterIsPluggedRight Then
            SlabPressure(1) =
                Slab_VerticalStressAtXZ(MyN, Xw(1), TopEl(1), DS, SoilCodes(0), P3.Slabs)
            QfieldPressure(1) = QfieldSuchargesAtX(MyN, Xw(1), DS.Surcharges)
            HighestStage(1) = Math.Max(WaterEl(0), WaterEl(1))
            tmpPressure(1) = Math.Max((HighestStage(1) - TopEl(1)) * gen, 0)
        End If
        If DS.UseRightWall Then
            If DS.Staging(1).S(MyN).WaterIsPluggedLeft Then
                SlabPressure(2) =
                    Slab_VerticalStressAtXZ(MyN, Xw(2), TopEl(2), DS, SoilCodes(0), P3.Slabs)
                QfieldPressure(2) = QfieldSuchargesAtX(MyN, Xw(2), DS.Surcharges)
                HighestStage(2) = Math.Max(WaterEl(2), WaterEl(3))
                tmpPressure(2) = Math.Max((HighestStage(2) - TopEl(2)) * gen, 0)
            End If
            If DS.Staging(1).S(MyN).WaterIsPluggedRight Then
                SlabPressure(3) =
                    Slab_VerticalStressAtXZ(MyN, Xw(3), TopEl(3), DS, SoilCodes(0), P3.Slabs)
                QfieldPressure(3) = QfieldSuchargesAtX(MyN, Xw(3), DS.Surcharges)
                HighestStage(3) = Math.Max(WaterEl(2), WaterEl(3))
                tmpPressure(3) = Math.Max((HighestStage(3) - TopEl(3)) * gen, 0)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets MyItemIndex to -1 and then compares the resistance U, scaled by FS, against the
    ''' combined slab and surcharge stress, choosing a branch by wall index and side.
    ''' </summary>
    Public Function Liner_ExamineRecommend(ByRef U As Double, ByRef FS As Double, qSlab As Double,
                                           ByRef qField As Double, ByRef Windex As Integer, ByRef Side As Integer,
                                           ByRef DS As DesignSection, ByRef MyItemIndex As Integer) As Integer
        MyItemIndex = -1
        ' This exits when U is less than FS * (qSlab + qField). For example, U = 50, FS = 1.5,
        ' qSlab = 20 and qField = 10 give 45, so execution continues to the branches.
        If U < FS * (qSlab + qField) Then
            Exit Function
        End If
        If DS.UseRightWall = False Then
            'only one wall
            Select Case Side
            Case -1
            Case 1
            End Select
        Else
            Select Case Windex
            Case 0
                Select Case Side
                Case -1
                Case 1
                End Select
            Case 1
                Select Case Side
                Case -1
                Case 1
                End Select
            End Select
        End If
    End Function
    ''' <summary>
    ''' Returns the water pressure under a slab support for stage MyN, or 0 if any condition fails.
    ''' The conditions are: lining in use, the support active at MyN, Type = 3, and the slab treated
    ''' as a plug. The wall side must also be flagged as plugged.
    ''' </summary>
    Public Function Slab_CalculateUbottom(ByRef MyN As Integer, ByRef SP As Support, ByRef DS As DesignSection,
                                          ByRef P3 As Project3D_Deep) As Double
        If DS.Staging(0).S(MyN).Water.UseLining = False Then Exit Function
        If SP.IsActive(MyN) = False Then Exit Function

        If SP.Type <> 3 Then Exit Function

        If SP.TreatSlabAsPlug(MyN) = False Then Exit Function
        ' Zbot is the slab underside: the centre Z minus half the slab thickness converted by
        ' ConvDX. For example, Z = 5 and H = 1 with ConvDX = 1 give Zbot = 4.5.
        Dim Zbot As Double = SP.Z - P3.Slabs(SP.Index).H * DS.MyInfo.ConvDX * 0.5
        ' sinbeta holds the cosine of the support angle. A positive value, for angles strictly
        ' between -90 and 90 degrees, selects the left side of the wall; otherwise the right side
        ' is used.
        Dim sinbeta As Double = Math.Cos(SP.Angle * Math.PI / 180.0)
        Dim iSupportIndex As Integer
        If DS.UseRightWall = False OrElse SP.WallIndexEnd < 0 Then
            'only one wall
            Select Case SP.WallIndex
            Case 0
                If sinbeta > 0 Then
                    If DS.Staging(0).S(MyN).WaterIsPluggedLeft Then
                        Dim Ydummy As Double = Water_EL(MyN, DS.Staging(0).MyWall.X, DS, iSupportIndex,
                                                        DS.Staging(0).S(MyN))
                        Dim YE As Double = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)) _
                                               .Y
                        ' Pressure is taken only when the ground level YE lies within the slab's
                        ' height, between Zbot and Z. With Zbot = 4.5 and Z = 5, a YE of 4.8
                        ' qualifies. The pressure is then read at the grid row that Find_iAtEL
                        ' returns for Zbot.
                        If Zbot <= YE And SP.Z >= YE Then
                            iSupportIndex = Find_iAtEL(DS.Staging(0).Wres, Zbot)
                            Slab_CalculateUbottom = DS.Staging(0).Wres.WpresL(iSupportIndex, MyN)
                        End If
                    End If
                Else
                    If DS.Staging(0).S(MyN).WaterIsPluggedRight Then
                        Dim Ydummy As Double = Water_EL(MyN, DS.Staging(0).S(MyN).SurfaceR(0).X, DS, iSupportIndex,
                                                        DS.Staging(0).S(MyN))
                        Dim YE As Double = DS.Staging(0).S(MyN).SurfaceR(0).Y
                        If Zbot <= YE And SP.Z >= YE Then
                            iSupportIndex = Find_iAtEL(DS.Staging(0).Wres, Zbot)
                            Slab_CalculateUbottom = DS.Staging(0).Wres.WpresR(iSupportIndex, MyN)
                        End If
                    End If

                End If

            Case 1
                If sinbeta > 0 Then
                    If DS.Staging(1).S(MyN).WaterIsPluggedLeft Then
                        Dim Ydummy As Double = Water_EL(MyN, DS.Staging(1).MyWall.X, DS, iSupportIndex,
                                                        DS.Staging(0).S(MyN))
                        Dim YE As Double = DS.Staging(1).S(MyN).SurfaceL(DS.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).Y
                        If Zbot <= YE And SP.Z >= YE Then
                            iSupportIndex = Find_iAtEL(DS.Staging(1).Wres, Zbot)
                            Slab_CalculateUbottom = DS.Staging(1).Wres.WpresL(iSupportIndex, MyN)
                        End If
                    End If
                Else
                    If DS.Staging(1).S(MyN).WaterIsPluggedRight Then
                        Dim Ydummy As Double = Water_EL(MyN, DS.Staging(1).S(MyN).SurfaceR(0).X, DS, iSupportIndex,
                                                        DS.Staging(0).S(MyN))
                        Dim YE As Double = DS.Staging(1).S(MyN).SurfaceR(0).Y
                        If Zbot <= YE And SP.Z >= YE Then
                            iSupportIndex = Find_iAtEL(DS.Staging(1).Wres, Zbot)
                            Slab_CalculateUbottom = DS.Staging(1).Wres.WpresR(iSupportIndex, MyN)
                        End If
                    End If
                End If
            End Select
        Else
            'two walls: calculate the average water pressure between both
            'if the liner is attached to both walls
            If DS.Staging(0).S(MyN).WaterIsPluggedRight Then
                ' The two-wall branch runs only when the right side of the first wall is plugged.
                ' It averages that side's pressure with the pressure on the left side of the
                ' second wall.
                Dim Ydummy As Double = Water_EL(MyN, DS.Staging(0).S(MyN).SurfaceR(0).X, DS, iSupportIndex,
                                                DS.Staging(0).S(MyN))
                Dim YlL As Double
                Dim YlR As Double
                Dim YE As Double = DS.Staging(0).S(MyN).SurfaceR(0).Y
                If Zbot <= YE And SP.Z >= YE Then
                    iSupportIndex = Find_iAtEL(DS.Staging(0).Wres, Zbot)
                    YlL = DS.Staging(0).Wres.WpresR(iSupportIndex, MyN)
                End If
                Ydummy = Water_EL(MyN, DS.Staging(1).MyWall.X, DS, iSupportIndex, DS.Staging(0).S(MyN))
                YE = DS.Staging(1).S(MyN).SurfaceL(DS.Staging(1).S(MyN).SurfaceL.GetUpperBound(0)).Y
                If Zbot <= YE And SP.Z >= YE Then
                    iSupportIndex = Find_iAtEL(DS.Staging(1).Wres, Zbot)
                    YlR = DS.Staging(1).Wres.WpresL(iSupportIndex, MyN)
                End If
                ' A side whose ground level falls outside the slab's height adds 0 to the sum,
                ' which halves the other side's pressure in the average.
                Slab_CalculateUbottom = (YlL + YlR) * 0.5
            End If
        End If
    End Function
End Module

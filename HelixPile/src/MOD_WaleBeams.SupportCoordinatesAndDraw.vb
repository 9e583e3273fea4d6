' Positions a wale beam against its support and draws its cross-section on a Graphics surface.
' PassSupportCoordinates works out Angle, x, z and tempXface. It uses the section sizes from one
' of three lists, chosen by WalerSectionType: 0 for steel WaleSection, 1 for hydraulic and 2 for
' timber. It also uses the support's angle and type and the wall or surface positions of the
' staging, and it writes this beam's index back onto the support. Draw and DrawBase read the
' stored x, z and Angle, so they give the right picture only after PassSupportCoordinates has run.
' They convert those values to pixels and colour the sections by ReturnMaxSTR when stress display
' is on. ToString writes the beam's fields as delimited text, and some fields depend on the
' version number.
Partial Module MOD_WaleBeams

    Partial Public Class WaleBeam
        ''' <summary>
        ''' Sets Me.Angle from Find_Angle, Me.x, Me.z and Me.tempXface, and sets WaleBeamIndex or
        ''' WaleBeamIndexEnd on DS.Supports(Me.Supportindex). The position is a base X plus myOffset
        ''' along the waler angle. The base X is the wall X, the staging surface point or the
        ''' support X, chosen by support type, slave status, the sign of the support angle's cosine
        ''' and the wall index.
        ''' </summary>
        Sub PassSupportCoordinates(ByRef DS As DesignSection, ByRef iSt As Integer, ByRef wls As List(Of WaleSection), ByRef WBindex As Integer, ByRef HydraulicWalers As List(Of HydraulicWale), ByRef TimberWalerSections As List(Of TimberSection), ByRef P3 As Project3D_Deep)
            Dim wSL As Double
            Dim Wh As Double, WB As Double, WC As Double
            Dim tempnBeams As Integer
            Dim tempWaleBeams As Boolean
            Dim HW As Double
            Dim tempSGMmax As Double, tempsym As Boolean
            Dim D1p As Dpoint, D2p As Dpoint
            Dim tempX1 As Double
            Dim Supportindex As Integer
            Supportindex = Me.Supportindex
            Dim AngleA As Double, AngleB As Double, myOffset As Double 'Angle of real walers and support in rad
            ' Only the sign of Math.Cos(AngleB) is used below, to decide which side of the support
            ' the beam sits on.
            AngleB = DS.Supports(Supportindex).Angle * Math.PI / 180

            ' Width WB, depth Wh, clear gap WC and beam count come from the list picked by
            ' WalerSectionType. Timber leaves WC at 0, and a steel section whose Type is neither 0
            ' nor 1 leaves WB and Wh at 0.
            Select Case Me.WalerSectionType
                Case 1
                    WB = HydraulicWalers(Me.Index).MainSection.bf
                    Wh = HydraulicWalers(Me.Index).MainSection.D
                    tempnBeams = 1
                    WC = HydraulicWalers(Me.Index).Cclear
                    tempnBeams = 1
                    If HydraulicWalers(Me.Index).UseMultipleBeams Then tempnBeams = HydraulicWalers(Me.Index).nBeams
                Case 0
                    tempnBeams = If(wls(Me.Index).UseMultipleBeams, wls(Me.Index).nBeams, 1)
                    WC = wls(Me.Index).Cclear
                    If wls(Me.Index).Type = 0 Then
                        WB = wls(Me.Index).BM.bf
                        Wh = wls(Me.Index).BM.D
                    ElseIf wls(Me.Index).Type = 1 Then
                        WB = wls(Me.Index).SL.Bf
                        Wh = wls(Me.Index).SL.H
                    End If
                Case 2
                    WB = TimberWalerSections(Me.Index).b
                    Wh = TimberWalerSections(Me.Index).D
                    tempnBeams = 1
            End Select
            ' Clamps a zero or negative beam count to 1 so that (tempnBeams - 1) in the offset
            ' below is never negative.
            tempnBeams = Math.Max(tempnBeams, 1)
            HW = Wh * DS.ProjectInfo.ConvDX
            WB *= DS.ProjectInfo.ConvDX
            WC = WC * DS.ProjectInfo.ConvDX
            Angle = Find_Angle(DS, wls)
            tempSGMmax = (90 - Angle) * Math.PI / 180
            AngleA = Angle * Math.PI / 180
            wSL = HW / 2
            ' Half the group's total width, projected by tan of the waler angle, plus half the
            ' depth. Example: 2 beams, WB=0.2, WC=0.1, HW=0.4. At Angle 0 this gives
            ' (0.15+0.1)*0+0.2 = 0.2. At Angle 45 it gives (0.15+0.1)*1+0.2 = 0.45.
            myOffset = ((tempnBeams - 1) * (WB + WC) / 2 + WB / 2) * Math.Abs(Math.Tan(AngleA)) + HW / 2
            tempsym = False
            tempWaleBeams = False
            Select Case Me.WalerSectionType
                Case 0 'STEEL WALERS
                    If wls(Me.Index).Type = 0 Then
                        If wls(Me.Index).IsChannel Then
                            ' A channel steel section used as a single beam is treated as
                            ' symmetric. The offset and width become the web thickness tw, and
                            ' tempsym switches z and the face to the formulas that keep z on the
                            ' support. Example: tw=0.01 gives myOffset=0.005*ConvDX.
                            If wls(Me.Index).UseMultipleBeams = True And wls(Me.Index).nBeams = 1 Then tempWaleBeams = True
                            If wls(Me.Index).UseMultipleBeams = False Then tempWaleBeams = True
                            If tempWaleBeams Then
                                WC = 0
                                myOffset = wls(Me.Index).BM.tw / 2 * DS.ProjectInfo.ConvDX
                                HW = wls(Me.Index).BM.tw * DS.ProjectInfo.ConvDX
                                tempsym = True
                            End If
                        End If
                    End If
                Case 2

                Case Else
            End Select
            ' D1p is the first SurfaceR point of staging 0 at stage iSt. D2p is set from staging 1
            ' only when a right wall is used.
            D1p = DS.Staging(0).S(iSt).SurfaceR(0)
            If DS.UseRightWall Then D2p = DS.Staging(1).S(iSt).SurfaceR(0)
            tempX1 = DS.Staging(Me.Wallindex).MyWall.X
            'correct walers to be passed from slave supports
            If DS.Supports(Supportindex).IsSlave Then
                ' For a slave support the base X is the support's own X. For types 0, 1 and 3 with
                ' an end wall, the far end lies at X - Lfree*cos(angle). Example: X=10, Lfree=5
                ' gives 5 at 0° and 15 at 180°.
                tempX1 = DS.Supports(Supportindex).X
                D1p.X = tempX1
                Select Case DS.Supports(Supportindex).Type
                    Case 0, 1, 3
                        If DS.Supports(Supportindex).WallIndexEnd >= 0 Then
                            If Me.Wallindex = DS.Supports(Supportindex).WallIndexEnd Then
                                tempX1 = DS.Supports(Supportindex).X - DS.Supports(Supportindex).Lfree * Math.Cos(DS.Supports(Supportindex).Angle * Math.PI / 180)
                            End If
                            D2p.X = DS.Supports(Supportindex).X - DS.Supports(Supportindex).Lfree * Math.Cos(DS.Supports(Supportindex).Angle * Math.PI / 180)
                        End If
                End Select
            End If
            ' Picks the base X. Types 0 and 5 use tempX1 when the cosine is negative. Types 1 and
            ' 3 use tempX1 when it is positive. A support between two different walls picks by
            ' Me.Wallindex instead. Types 2 and 4 skip the right-wall test, and any other type
            ' leaves x as it was.
            Select Case DS.Supports(Supportindex).Type
                Case 0, 5
                    ' A WallIndexEnd of exactly -1 fails this test. Only values below -1, or
                    ' having no right wall, take the single-wall branch.
                    If DS.UseRightWall = False Or DS.Supports(Supportindex).WallIndexEnd < -1 Then
                        If Math.Cos(AngleB) < 0 Then
                            Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                        Else
                            Me.x = D1p.X + myOffset * Math.Cos(AngleA)
                        End If
                    Else
                        If DS.Supports(Supportindex).WallIndex >= 0 And DS.Supports(Supportindex).WallIndexEnd >= 0 And (DS.Supports(Supportindex).WallIndex <> DS.Supports(Supportindex).WallIndexEnd) Then
                            If Me.Wallindex = 0 Then
                                Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                            Else
                                Me.x = D2p.X + myOffset * Math.Cos(AngleA)
                            End If
                        Else
                            If Math.Cos(AngleB) < 0 Then
                                Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                            Else
                                If Me.Wallindex = 0 Then
                                    Me.x = D1p.X + myOffset * Math.Cos(AngleA)
                                Else
                                    Me.x = D2p.X + myOffset * Math.Cos(AngleA)
                                End If
                            End If
                        End If
                    End If
                Case 1
                    If DS.UseRightWall = False Or DS.Supports(Supportindex).WallIndexEnd < -1 Then
                        If Math.Cos(AngleB) > 0 Then
                            Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                        Else
                            Me.x = D1p.X + myOffset * Math.Cos(AngleA)
                        End If
                    Else
                        If DS.Supports(Supportindex).WallIndex >= 0 And DS.Supports(Supportindex).WallIndexEnd >= 0 And (DS.Supports(Supportindex).WallIndex <> DS.Supports(Supportindex).WallIndexEnd) Then
                            If Me.Wallindex = 0 Then
                                Me.x = D1p.X + myOffset * Math.Cos(AngleA)
                            Else
                                Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                            End If
                        Else
                            If Math.Cos(AngleB) > 0 Then
                                Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                            Else
                                Me.x = D1p.X + myOffset * Math.Cos(AngleA)
                            End If
                        End If
                    End If
                Case 2, 4
                    If Math.Cos(AngleB) > 0 Then
                        Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                    Else
                        If Me.Wallindex = 0 Then
                            Me.x = D1p.X + myOffset * Math.Cos(AngleA)
                        Else
                            Me.x = D2p.X + myOffset * Math.Cos(AngleA)
                        End If
                    End If
                Case 3
                    If DS.UseRightWall = False Or DS.Supports(Supportindex).WallIndexEnd < -1 Then
                        If Math.Cos(AngleB) > 0 Then
                            Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                        Else
                            Me.x = D1p.X + myOffset * Math.Cos(AngleA)
                        End If
                    Else
                        If DS.Supports(Supportindex).WallIndex >= 0 And DS.Supports(Supportindex).WallIndexEnd >= 0 And (DS.Supports(Supportindex).WallIndex <> DS.Supports(Supportindex).WallIndexEnd) Then
                            If Me.Wallindex = 0 Then
                                Me.x = D1p.X + myOffset * Math.Cos(AngleA)
                            Else
                                Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                            End If
                        Else
                            If Math.Cos(AngleB) > 0 Then
                                Me.x = tempX1 + myOffset * Math.Cos(AngleA)
                            Else
                                If Me.Wallindex = 0 Then
                                    Me.x = D1p.X + myOffset * Math.Cos(AngleA)
                                Else
                                    Me.x = D2p.X + myOffset * Math.Cos(AngleA)
                                End If
                            End If
                        End If
                    End If
            End Select
            ' An automatic internal slab on a wall of WallType 4 replaces the computed x with the
            ' wall centre, X + W/2.
            If Me.WalerSectionType = 0 Then 'Steel Wales In Interior
                If wls(Me.Index).Type = 1 And wls(Me.Index).Auto_Internal Then 'Internal slab
                    If DS.Staging(Me.Wallindex).MyWall.WallType = 4 Then 'Interior
                        Me.x = DS.Staging(Me.Wallindex).MyWall.X + DS.Staging(Me.Wallindex).MyWall.W / 2
                    End If
                End If
            End If
            'correct waler position again
            If tempsym Then
                Me.z = DS.Supports(Supportindex).Z 'only for wale beams
                Dim AngleC As Double = (Angle + 90) * Math.PI / 180
                Me.tempXface = x + HW * Math.Cos(AngleC) / Math.Abs(Math.Cos(AngleC)) / 2
            Else
                Me.z = DS.Supports(Supportindex).Z + myOffset * Math.Sin(AngleA)
                Me.tempXface = x + HW * Math.Cos(Angle * Math.PI / 180) / Math.Abs(Math.Cos(Angle * Math.PI / 180)) / 2
            End If
            '*******************************************************
            'assign waler index to supports
            Try
                ' Records WBindex on whichever end of the support matches this beam's wall. If
                ' neither end matches, nothing is set. Any exception is swallowed and the support
                ' keeps its previous indexes.
                If Me.Wallindex = DS.Supports(Supportindex).WallIndex Then
                    DS.Supports(Supportindex).WaleBeamIndex = WBindex
                ElseIf Me.Wallindex = DS.Supports(Supportindex).WallIndexEnd Then
                    DS.Supports(Supportindex).WaleBeamIndexEnd = WBindex
                End If
            Catch ex As Exception

            End Try
            '********************************************************
            If DS.Staging(Me.Wallindex).MyWall.WallType = 0 Then 'Interior 
                ' Widths are compared rounded to 3 decimals. When the wall is wider than the
                ' section beam depth, x and the face move by half the difference. Example: W=0.8
                ' and D*ConvDX=0.5 give a shift of 0.15.
                If Math.Round(DS.Staging(Me.Wallindex).MyWall.W, 3) > Math.Round(DS.GetWallSection(Me.Wallindex, P3).Beam.D * DS.ProjectInfo.ConvDX, 3) Then
                    'convert walers to be passed from supports to interior walls
                    Dim myOffsetW As Double = (DS.Staging(Me.Wallindex).MyWall.W - DS.GetWallSection(Me.Wallindex, P3).Beam.D * DS.ProjectInfo.ConvDX) * 0.5
                    If DS.Supports(Supportindex).Type <= 3 Or DS.Supports(Supportindex).Type = 6 Then
                        Dim SupportAngle As Double = DS.Supports(Supportindex).Angle * Math.PI / 180
                        ' The shift's sign is the sign of cos(support angle) times the sign of
                        ' cos(waler angle), so it moves toward or away from the support. Only
                        ' support types 0 to 3 and 6 get it.
                        Me.x += myOffsetW * Math.Cos(SupportAngle) / Math.Abs(Math.Cos(SupportAngle)) * Math.Cos(Angle * Math.PI / 180) / Math.Abs(Math.Cos(Angle * Math.PI / 180))
                        Me.tempXface += myOffsetW * Math.Cos(SupportAngle) / Math.Abs(Math.Cos(SupportAngle)) * Math.Cos(Angle * Math.PI / 180) / Math.Abs(Math.Cos(Angle * Math.PI / 180))
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Draws this beam for stage MyN from the stored x, z and Angle. It draws one or several
        ''' side-by-side sections and may add a stress label. On Error GoTo Line sends any runtime
        ''' error to the end, so a failure can leave the drawing half done with no error raised.
        ''' </summary>
        Sub Draw(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef WLS As List(Of WaleSection), ByRef DS As DesignSection, ByRef MyN As Integer, ByRef ShowStressCheckB As Boolean, ByRef ShowSTRmaxB As Boolean, ByRef ShowSTRmaxGlobalB As Boolean, ByRef HydraulicWalers As List(Of HydraulicWale), ByRef TimberWalerSections As List(Of TimberSection))
            On Error GoTo Line

            Dim tempColor1 As Color = Color.LightGray
            Dim tempColor2 As Color = Color.Black
            Dim tempSTR As Double
            ' Timber gets its own default fill. When stress display is on, the stage is active and
            ' staging 0 is calculated, the fill becomes the stress colour. The outline follows it
            ' only for hydraulic sections and steel sections of Type 0.
            If WalerSectionType = 2 Then tempColor1 = Color.BurlyWood
            If ShowStressCheckB = True Then
                If IsActive(MyN) = True Then
                    If DS.Staging(0).S(MyN).IsCalculated Then
                        tempSTR = ReturnMaxSTR(MyN, ShowSTRmaxB, ShowSTRmaxGlobalB)
                        tempColor1 = interpolatedcolor(tempSTR)
                        If Me.WalerSectionType = 1 Then
                            tempColor2 = tempColor1
                        ElseIf Me.WalerSectionType = 0 Then
                            If WLS(Me.Index).Type = 0 Then tempColor2 = tempColor1
                        End If
                    End If
                End If
            End If
            ' Ndraw is the number of beams placed side by side, Hsec is the clear gap and bsec is
            ' the flange or timber width. All three are used only for spacing.
            Dim Jj As Integer, Ndraw As Integer = 1
            Dim Hsec As Double, bsec As Double, N As Double, IsDouble As Boolean, IsDrawn As Boolean = False
            Select Case WalerSectionType
                Case 1
                    Ndraw = 1
                    If HydraulicWalers(Me.Index).UseMultipleBeams Then
                        Ndraw = HydraulicWalers(Me.Index).nBeams
                        bsec = HydraulicWalers(Me.Index).MainSection.bf
                        Hsec = HydraulicWalers(Me.Index).Cclear
                    End If
                Case 0
                    Ndraw = WLS(Me.Index).nBeams
                    If WLS(Me.Index).UseMultipleBeams = False Then Ndraw = 1
                    Hsec = WLS(Me.Index).Cclear
                    If WLS(Me.Index).Type = 0 Then
                        bsec = WLS(Me.Index).BM.bf
                    End If
                Case 2
                    Ndraw = 1
                    Hsec = 0
                    bsec = TimberWalerSections(Me.Index).b
            End Select

            Hsec *= DS.ProjectInfo.ConvDX
            bsec *= DS.ProjectInfo.ConvDX
            ' An inactive stage is drawn with an empty fill and a dark gray outline, and
            ' IsDrawn=True is passed on to the section drawers.
            If IsActive(MyN) = False Then
                tempColor1 = Color.Empty
                tempColor2 = Color.DarkGray
                IsDrawn = True
            End If
            Jj = Me.Index
            ' World to pixels: x is measured from MyG.Xmin and scaled by SCL, and z is flipped
            ' from MyG.Ymax and scaled by ScaleY. Example: Xo=50, x=3, Xmin=1, SCL=20 gives X1=90.
            Dim X1 As Double = Xo + (Me.x - MyG.Xmin) * SCL
            Dim Z1 As Double = Zo + (MyG.Ymax - Me.z) * MyG.ScaleY
            Dim tempX(Ndraw - 1) As Double, tempZ(Ndraw - 1) As Double
            tempX(0) = Me.x
            tempZ(0) = Me.z
            Dim AngleB As Double = Me.Angle
            Dim alfa As Double = Me.Angle * Math.PI / 180
            ' Corrects the angle for unequal axis scales. Example: at 45° with ScaleY = 2*SCL,
            ' alfa becomes atan(2), about 63.4°.
            alfa = Math.Atan(MyG.ScaleY * Math.Tan(alfa) / SCL)
            ' WLen is half the centre-to-centre span of the group. The first beam is shifted
            ' across the angle by WLen and each next one is stepped by bsec+Hsec. Example: 3
            ' beams, bsec=0.2, Hsec=0.1 and alfa=0 give z+0.3, z and z-0.3.
            Dim WLen As Double = (Ndraw - 1) * (bsec + Hsec) / 2
            Dim DeltaX As Double = WLen * Math.Cos(alfa)
            Dim DeltaZ As Double = WLen * Math.Sin(alfa)

            Select Case WalerSectionType
                Case 1
                    If Ndraw > 1 Then
                        Dim DZ As Double = (Hsec + bsec) * Math.Sin(alfa)
                        Dim DX As Double = (Hsec + bsec) * Math.Cos(alfa)
                        tempX(0) = Me.x - DeltaZ
                        tempZ(0) = Me.z + DeltaX
                        For Jj = 1 To Ndraw - 1
                            tempX(Jj) = tempX(Jj - 1) + DZ
                            tempZ(Jj) = tempZ(Jj - 1) - DX
                        Next
                    End If
                    ' alfa now holds Me.Angle in degrees. It is passed to the section drawer, and
                    ' the label test later converts it back to radians.
                    alfa = Me.Angle
                    For Jj = 0 To Ndraw - 1
                        X1 = Xo + (tempX(Jj) - MyG.Xmin) * SCL
                        Z1 = Zo + (MyG.Ymax - tempZ(Jj)) * MyG.ScaleY
                        Draw_SteelBeamSection(HydraulicWalers(Me.Index).MainSection, alfa, g, SCLP, X1, Z1, tempColor1, tempColor1, IsDouble, N, IsDrawn, tempColor2, Nothing)
                        ' Z1 is reset to a label height past the group, by half the total widths
                        ' plus gaps. X1 keeps the last beam's pixel X, and the STR label uses
                        ' both.
                        Z1 = Zo + (MyG.Ymax - Me.Z + 0.5 * HydraulicWalers(Me.Index).MainSection.bf * DS.ProjectInfo.ConvDX * Ndraw + 0.5 * HydraulicWalers(Me.Index).Cclear * (Ndraw - 1) * DS.ProjectInfo.ConvDX) * MyG.ScaleY
                    Next
                Case 0
                    If WLS(Me.Index).Type = 0 Then 'STEEL
                        If Ndraw > 1 Then
                            Dim DZ As Double = (Hsec + bsec) * Math.Sin(alfa)
                            Dim DX As Double = (Hsec + bsec) * Math.Cos(alfa)
                            tempX(0) = Me.x - DeltaZ
                            tempZ(0) = Me.z + DeltaX
                            For Jj = 1 To Ndraw - 1
                                tempX(Jj) = tempX(Jj - 1) + DZ
                                tempZ(Jj) = tempZ(Jj - 1) - DX
                            Next
                        End If
                    End If
                    Select Case WLS(Me.Index).Type
                        Case 0
                            alfa = Me.Angle
                            ' A BM.Type of 3 with exactly two beams is drawn once as a double
                            ' section with spacing N=Cclear, at the beam's own X1 and Z1. Every
                            ' other BM.Type 3 case is also drawn once.
                            If WLS(Me.Index).BM.Type = 3 Then
                                If WLS(Me.Index).nBeams = 2 And WLS(Me.Index).UseMultipleBeams Then
                                    IsDouble = True
                                    N = WLS(Me.Index).Cclear
                                End If
                                Draw_SteelBeamSection(WLS(Me.Index).BM, alfa, g, SCLP, X1, Z1, tempColor1, tempColor1, IsDouble, N, IsDrawn, tempColor2, Nothing)
                                Z1 = Zo + (MyG.Ymax - Me.Z + 0.5 * WLS(Me.Index).BM.bf * DS.ProjectInfo.ConvDX * Ndraw + 0.5 * WLS(Me.Index).Cclear * (Ndraw - 1) * DS.ProjectInfo.ConvDX) * MyG.ScaleY
                            Else
                                ' Setting BM.Type to 0 changes the shared WaleSection in the WLS
                                ' list, so the change stays after drawing.
                                If WLS(Me.Index).BM.Type <> 0 And WLS(Me.Index).BM.Type <> 2 Then WLS(Me.Index).BM.Type = 0
                                For Jj = 0 To Ndraw - 1
                                    X1 = Xo + (tempX(Jj) - MyG.Xmin) * SCL
                                    Z1 = Zo + (MyG.Ymax - tempZ(Jj)) * MyG.ScaleY
                                    Draw_SteelBeamSection(WLS(Me.Index).BM, alfa, g, SCLP, X1, Z1, tempColor1, tempColor1, IsDouble, N, IsDrawn, tempColor2, Nothing)
                                    Z1 = Zo + (MyG.Ymax - Me.Z + 0.5 * WLS(Me.Index).BM.bf * DS.ProjectInfo.ConvDX * Ndraw + 0.5 * WLS(Me.Index).Cclear * (Ndraw - 1) * DS.ProjectInfo.ConvDX) * MyG.ScaleY
                                Next
                            End If
                        Case 1
                            ' The slab drawer receives the angle in degrees (AngleB) and the
                            ' project info for its own unit handling.
                            Draw_SlabSection(g, WLS(Me.Index).SL, AngleB, X1, Z1, SCLP, tempColor1, tempColor2, IsDrawn, DS.ProjectInfo)
                            Z1 = Zo + (MyG.Ymax - Me.Z + WLS(Me.Index).SL.Bf * DS.ProjectInfo.ConvDX / 2) * MyG.ScaleY
                    End Select
                Case 2 'Timber
                    alfa = Me.Angle
                    ' Timber is drawn through a temporary SteelBeam of Type 6 that carries the
                    ' timber depth and width. Jj still equals Me.Index from the assignment above.
                    Dim TimberBeam As New SteelBeam
                    TimberBeam.D = TimberWalerSections(Jj).D
                    TimberBeam.bf = TimberWalerSections(Jj).b
                    TimberBeam.Type = 6
                    Draw_SteelBeamSection(TimberBeam, alfa, g, SCLP, X1, Z1, tempColor1, tempColor1, IsDouble, N, IsDrawn, tempColor2, Nothing)
                    Z1 = Zo + (MyG.Ymax - Me.Z + 0.5 * TimberWalerSections(Me.Index).D * DS.ProjectInfo.ConvDX * Ndraw + 0.5 * TimberWalerSections(Me.Index).D * (Ndraw - 1) * DS.ProjectInfo.ConvDX) * MyG.ScaleY
            End Select
            ' The label needs a calculated stage, Show_MinMax and stress display all on. tempSTR
            ' is 0 unless the colouring branch above ran.
            If DS.Staging(0).S(MyN).IsCalculated Then
                If Show_MinMax = True And ShowStressCheckB Then
                    Dim XL As Integer, ZN As Integer
                    ' When the angle's cosine is not positive, the label is shifted left by its
                    ' measured width (layout width 150) so that it ends at X1.
                    If Math.Cos(alfa * Math.PI / 180) > 0 Then
                        XL = X1
                        ZN = Z1
                    Else
                        XL = X1 - g.MeasureString("STR= " & Math.Round(tempSTR, 3), MyFontSmall, 150).Width
                        ZN = Z1
                    End If
                    Dim MySolidBrush As New SolidBrush(tempColor1)
                    g.DrawString("STR= " & Math.Round(tempSTR, 3), MyFontSmall, MySolidBrush, XL, ZN)
                    MySolidBrush.Dispose()
                End If
            End If
Line:
        End Sub
        ''' <summary>
        ''' Same drawing as Draw for a single given steel WaleSection, without the hydraulic or
        ''' timber branches and without a stress label. A BM.Type 3 section is drawn once, and GoTo
        ''' Line then leaves the method.
        ''' </summary>
        Sub DrawBase(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef WLS As WaleSection, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef ShowStressCheckB As Boolean, ByRef ShowSTRmaxB As Boolean, ByRef ShowSTRmaxGlobalB As Boolean)
            On Error GoTo Line

            Dim tempColor1 As Color = Color.LightGray
            Dim tempColor2 As Color = Color.Black
            If ShowStressCheckB = True Then
                If IsActive(MyN) = True Then
                    If DS.Staging(0).S(MyN).IsCalculated Then
                        Dim tempSTR As Double = ReturnMaxSTR(MyN, ShowSTRmaxB, ShowSTRmaxGlobalB)
                        tempColor1 = interpolatedcolor(tempSTR)
                        If WLS.Type = 0 Then
                            tempColor2 = tempColor1
                        End If
                    End If
                End If
            End If
            Dim Jj As Integer, Ndraw As Integer
            Dim Hsec As Double, bsec As Double, N As Double, IsDouble As Boolean, IsDrawn As Boolean = False
            Ndraw = WLS.nBeams
            If WLS.UseMultipleBeams = False Then Ndraw = 1
            Hsec = WLS.Cclear

            Hsec *= DS.ProjectInfo.ConvDX
            If WLS.Type = 0 Then bsec = WLS.BM.bf
            bsec *= DS.ProjectInfo.ConvDX
            If IsActive(MyN) = False Then
                tempColor1 = Color.Empty
                tempColor2 = Color.DarkGray
                IsDrawn = True
            End If
            Jj = Me.Index
            Dim X1 As Double = Xo + (Me.x - MyG.Xmin) * SCL
            Dim Z1 As Double = Zo + (MyG.Ymax - Me.z) * MyG.ScaleY
            ' Ndraw comes straight from nBeams when UseMultipleBeams is set, so a zero there would
            ' give an upper bound of -1.
            Dim tempX(Ndraw - 1) As Double, tempZ(Ndraw - 1) As Double
            tempX(0) = Me.x
            tempZ(0) = Me.z
            Dim alfa As Double = Me.Angle
            Dim AngleB As Double = alfa
            alfa = Me.Angle * Math.PI / 180
            ' Same scale correction as in Draw: the tangent is stretched by ScaleY/SCL so the
            ' drawn angle matches the distorted axes.
            alfa = Math.Atan(MyG.ScaleY * Math.Tan(alfa) / SCL)
            Dim WLen As Double = (Ndraw - 1) * (bsec + Hsec) / 2
            Dim DeltaX As Double = WLen * Math.Cos(alfa)
            Dim DeltaZ As Double = WLen * Math.Sin(alfa)
            If WLS.Type = 0 Then 'STEEL
                If Ndraw > 1 Then
                    Dim DZ As Double = (Hsec + bsec) * Math.Sin(alfa)
                    Dim DX As Double = (Hsec + bsec) * Math.Cos(alfa)
                    tempX(0) = Me.x - DeltaZ
                    tempZ(0) = Me.z + DeltaX
                    For Jj = 1 To Ndraw - 1
                        tempX(Jj) = tempX(Jj - 1) + DZ
                        tempZ(Jj) = tempZ(Jj - 1) - DX
                    Next
                End If
            End If
            Select Case WLS.Type
                Case 0
                    alfa = Me.Angle
                    If WLS.BM.Type = 3 Then
                        If WLS.nBeams = 2 And WLS.UseMultipleBeams Then
                            IsDouble = True
                            N = WLS.Cclear
                        End If
                        Draw_SteelBeamSection(WLS.BM, alfa, g, SCLP, X1, Z1, tempColor1, tempColor1, IsDouble, N, IsDrawn, tempColor2, Nothing)
                        GoTo Line
                    End If
                    ' Steel types other than 0 and 2 are set to 0 on the passed section itself.
                    If WLS.BM.Type <> 0 And WLS.BM.Type <> 2 Then WLS.BM.Type = 0
                    For Jj = 0 To Ndraw - 1
                        X1 = Xo + (tempX(Jj) - MyG.Xmin) * SCL
                        Z1 = Zo + (MyG.Ymax - tempZ(Jj)) * MyG.ScaleY
                        Draw_SteelBeamSection(WLS.BM, alfa, g, SCLP, X1, Z1, tempColor1, tempColor1, IsDouble, N, IsDrawn, tempColor2, Nothing)
                    Next
                Case 1
                    Draw_SlabSection(g, WLS.SL, AngleB, X1, Z1, SCLP, tempColor1, tempColor2, IsDrawn, DS.ProjectInfo)
            End Select
Line:
        End Sub
        ''' <summary>
        ''' Returns the largest of the moment, general and shear check values. Global maxima take
        ''' priority, then envelope maxima, then the values at stage MyN. Example: 0.8, 0.6 and 0.9
        ''' give 0.9.
        ''' </summary>
        Function ReturnMaxSTR(ByRef MyN As Integer, ByRef Show_ENV As Boolean, ByRef Show_GlobalB As Boolean) As Double
            Dim tempSTR As Double
            If Show_GlobalB Then
                tempSTR = Math.Max(StressCheckMmaxGlobal, StressCheckmaxGlobal)
                tempSTR = Math.Max(StressCheckVmaxGlobal, tempSTR)
            ElseIf Show_ENV Then
                tempSTR = Math.Max(StressCheckMmax, StressCheckmax)
                tempSTR = Math.Max(StressCheckVmax, tempSTR)
            Else
                tempSTR = Math.Max(StressCheckM(MyN), StressCheck(MyN))
                tempSTR = Math.Max(StressCheckV(MyN), tempSTR)
            End If
            Return tempSTR
        End Function
        ''' <summary>
        ''' Joins the fields with delimiter D and ends the header line with vbCrLf. Then come the
        ''' upper bound of IsActive and one line per flag. tempXface is written only from version
        ''' 8.18 and WalerSectionType only from 12.49, so a reader must apply the same version
        ''' gates.
        ''' </summary>
        Public Function ToString(ByRef D As String, ByRef MyVER As Double) As String 'MOD_2
            Dim Jj As Integer
            ' An empty Name is replaced by a single space on the object itself, so the first field
            ' is never empty.
            If Me.Name = "" Then Me.Name = " "
            Dim MyS As String
            MyS = ""
            MyS += Me.Name + D
            MyS += Me.x & D
            MyS += Me.z & D
            MyS += Me.Angle & D
            MyS += Me.TypeUnbracedY & D
            MyS += Me.LunbracedY & D
            MyS += Me.LuserY & D
            MyS += Me.Ntype & D
            MyS += Me.Npercent & D
            MyS += Me.Nuser & D
            MyS += Me.BaseType & D
            MyS += Me.IsPointLoad & D
            MyS += Me.Index & D
            If MyVER >= 8.18 Then MyS += Me.tempXface & D
            MyS += Me.Wallindex & D
            MyS += Me.Supportindex & vbCrLf
            ' The upper bound is written rather than the count, so the number of flag lines that
            ' follow is Jmax + 1.
            Dim Jmax As Integer = Me.IsActive.GetUpperBound(0)
            MyS += Jmax & vbCrLf
            For Jj = 0 To Jmax
                MyS += Me.IsActive(Jj) & vbCrLf
            Next
            If MyVER >= 12.49 Then MyS += Me.WalerSectionType & vbCrLf
            Return MyS
        End Function
    End Class


End Module

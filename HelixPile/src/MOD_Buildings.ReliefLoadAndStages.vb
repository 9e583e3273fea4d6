' Draws a building on a 2D section, keeps its per-stage loads, builds a base-mat surcharge and
' inserts stages. All of it is keyed by a stage index shared by IsActive, the footing, column and
' beam load arrays and the BaseArea arrays. Calc_LoadsGenMat zeroes and recomputes loads stage by
' stage, then GenerateBuildingMat adds the active footing loads and the slab weight into one
' uniform pressure per stage. CALC_BuildingReliefLoad turns the soil stress at the foundation
' level into one upward rectangular footing load for the wall calculation. AddStage grows every
' per-stage array before CopyStage fills the new slot, and InsertStage shifts stages up behind it.
Imports MitaRen

Partial Module MOD_Buildings
    Partial Public Class Building

#Region "Custom Subs"
        ''' <summary>
        ''' Writes the building name just above its roof line in 8 pt bold Arial. It is red when the
        ''' building is active at stage MyN and light gray when it is not.
        ''' </summary>
        Public Sub Draw_Name2D(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DrawWithinLimits As Boolean, OptForceX As Boolean, ByRef Xuser As Double)
            Dim X As Integer
            Dim Z As Integer
            ' With DrawWithinLimits set, nothing is drawn when the roof elevation GradeEL + H lies
            ' outside the plot's Ymin..Ymax range.
            If DrawWithinLimits Then
                If GradeEL + H > MyG.Ymax Or GradeEL + H < MyG.Ymin Then
                    Exit Sub
                End If
            End If
            Dim printFont As Font = New Font("Arial", 8, FontStyle.Bold)
            Dim myBrush As New SolidBrush(Color.Red)
            If OptForceX = True Then
                ' Forced mode puts the label at the caller's Xuser instead of at the building's
                ' mid-width.
                X = Xo + (Xuser - MyG.Xmin) * SCLx
            Else
                ' Front edge is X0 and back edge is X0 - Xwidth, so X0 - Xwidth/2 is the plan
                ' centre, scaled from the plot origin.
                X = Xo + (X0 - Xwidth / 2 - MyG.Xmin) * SCLx
            End If
            ' Screen z grows downward from Ymax. The extra -15 pixels lifts the text above the
            ' roof line.
            Z = Zo + (MyG.Ymax - (GradeEL + H)) * SCLz - 15
            If IsActive(MyN) = False Then
                myBrush.Color = Color.LightGray
            End If
            Dim myString As String = Me.Name
            Try
                Dim s As SizeF
                s = g.MeasureString(myString, printFont)
                ' Shifting left by half the measured text width centres the label on X. For a
                ' 40-pixel-wide name at X = 300, drawing starts at 280.
                X = X - s.Width / 2
                g.DrawString(myString, printFont, myBrush, X, Z)
            Catch ex As Exception
                Exit Sub
            Finally
                ' Finally runs even after the Exit Sub in Catch, so the font and brush are
                ' disposed on both paths.
                printFont.Dispose()
                myBrush.Dispose()
            End Try
        End Sub
        ''' <summary>
        ''' Outlines an inactive building as a light-gray dash-dot rectangle, from the back edge X0
        ''' - Xwidth across Xwidth and down from the roof line.
        ''' </summary>
        Public Sub Draw_BuildingDeactivated(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DrawWithinLimits As Boolean)
            Dim z As Integer
            Dim x As Integer
            Dim wx, wz As Integer
            Dim Hwall As Double
            If DrawWithinLimits Then
                If GradeEL + H > MyG.Ymax Or GradeEL + H < MyG.Ymin Then
                    Exit Sub
                End If
            End If
            Dim myPen As Pen
            myPen = New Pen(Color.LightGray)
            myPen.Width = 1
            myPen.DashStyle = Drawing2D.DashStyle.DashDot
            'Calculating coordinates for polyline
            x = Xo + ((Me.X0 - Me.Xwidth) - MyG.Xmin) * SCLx
            z = Zo + (MyG.Ymax - (Me.GradeEL + Me.H)) * SCLz
            wx = Me.Xwidth * SCLx
            ' Rectangle height adds H only when there are floors and Hb only when there are
            ' basements. With neither, the height stays 0 and a flat line is drawn.
            If nFloors > 0 Then
                Hwall = Me.H * SCLz
            End If
            If nBasement > 0 Then
                Hwall = Hwall + Me.Hb * SCLz
            End If
            wz = Hwall
            g.DrawRectangle(myPen, x, z, wx, wz)
            myPen.Dispose()
        End Sub
        ''' <summary>
        ''' Zeroes the stage-MyN footing loads, column top and bottom loads and beam end reactions,
        ''' so they can be recomputed without piling up.
        ''' </summary>
        Public Sub Reset_BuildingLoads(ByRef MyN As Integer)
            Dim X, Y As Integer
            Dim nX, nY As Integer
            ' Each element group has its own empty Try, so a missing or short array in one group
            ' still lets the next groups be cleared.
            Try
                nX = Foot.GetUpperBound(0)
                nY = Foot.GetUpperBound(1)
                For X = 0 To nX
                    For Y = 0 To nY
                        Foot(X, Y).P(MyN) = 0
                    Next
                Next
            Catch ex As Exception
            End Try
            Dim z As Integer
            Try
                nX = Columns.GetUpperBound(0)
                nY = Columns.GetUpperBound(1)
                For z = 0 To Columns.GetUpperBound(2)
                    For X = 0 To nX
                        For Y = 0 To nY
                            Columns(X, Y, z).Pt(MyN) = 0
                            Columns(X, Y, z).Pb(MyN) = 0
                        Next
                    Next
                Next
            Catch ex As Exception
            End Try
            Try
                nX = Beams.GetUpperBound(0)
                For X = 0 To nX
                    Beams(X).R1z(MyN) = 0
                    Beams(X).R2z(MyN) = 0
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Works out the soil stress released at the building's foundation level and applies it as
        ''' one upward rectangular load to the wall's results for stage MyN.
        ''' </summary>
        Public Sub CALC_BuildingReliefLoad(ByRef MyN As Integer, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef MyB As Boring, ByRef GWT As GroundWaterStageData, ByRef MyU As Integer, ByRef MySoils As List(Of Soil),
                                           ByRef DS As DesignSection, ByRef MyWres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            Dim EL As Double
            'Effective *weighted average* elevation for unloading
            If Me.nBasement > 0 Then
                ' With basements the unloading level is the basement floor; otherwise it is the
                ' underside of the base slab.
                EL = Me.GradeEL - Me.Hb
            Else
                EL = Me.GradeEL - Me.FloorTBase
            End If
            Dim XFront As Double, XBack As Double
            Dim Ucrown As Double
            Dim U1 As Double
            Dim U2 As Double
            Dim Uvalue As Double
            Dim ZG As Double
            XFront = Me.X0
            XBack = Me.X0 - Me.Xwidth
            ' By default both water levels come from the stage water line at the wall's X. A
            ' custom groundwater surface replaces them with its own levels at the front and back
            ' edges.
            Uvalue = MODwater.Y_water(ST.Water, MyW.X)
            ZG = Uvalue
            Try
                If GWT.UseCustomSurface = True Then
                    Uvalue = GWT.CustomSurface.Y_Surface(XFront)
                    ZG = GWT.CustomSurface.Y_Surface(XBack)
                End If
            Catch ex As Exception
            End Try
            ' Pore pressures are taken at the unloading level at the front and back edges, at the
            ' wall's Y.
            U1 = Water_UatXYZ(MyN, GWT, ST, ST, XFront, EL, MyW.Y, MyU, DS.ProjectInfo, DS)
            U2 = Water_UatXYZ(MyN, GWT, ST, ST, XBack, EL, MyW.Y, MyU, DS.ProjectInfo, DS)
            ' Averages two vertical effective stress evaluations, one with the front water level
            ' and pressure and one with the back pair.
            Ucrown = 0.5 * (SVE(MyN, XFront, EL, Uvalue, U1, MyB, True, MyU, MySoils, DS, False, DS.UseCustomLineMode, SoilCodes(0), False, P3) +
                SVE(MyN, XFront, EL, ZG, U2, MyB, True, MyU, MySoils, DS, False, DS.UseCustomLineMode, SoilCodes(0), False, P3))
            ' Multiplying the average stress by the plan area gives a total force. For example, 50
            ' over a 20 by 10 footprint gives 10000.
            Ucrown = Ucrown * Me.Ywidth * Me.Xwidth
            Dim F As Footing
            F = New Footing(False)
            F.Shape = 0
            F.Bx = Me.Xwidth
            F.By = Me.Ywidth
            ReDim F.IsActive(MyN)
            ReDim F.P(MyN)
            ReDim F.AverageLoad(MyN)
            ReDim F.TreatAsPointLoad(MyN)
            F.Dyw = MyW.W
            ' Integration spacing is one tenth of each plan dimension. Here Shape = 0 with Bx and
            ' By sets a rectangle matching the footprint.
            F.Dx = F.Bx / 10
            F.Dy = F.By / 10
            F.nMin = 2
            ' The load sits at the plan centre: X midway between front and back, and Y half the
            ' width from Y0.
            F.X = (XFront + XBack) / 2
            F.Y = Me.Ywidth / 2 + Me.Y0
            F.Z = EL
            ' The negative sign makes the load act as relief (upward) rather than as a surcharge.
            ' The footing is active only for stage MyN.
            F.P(MyN) = -Ucrown
            F.IsActive(MyN) = True
            Try
                ' A failure in the wall calculation is reported in a message box instead of being
                ' thrown to the caller.
                DeepCalculatorSimple.Calculate_Footing_Sx_Wall(F, MyN, ST, MyWres, True, DS, 1, MyScratch, P3)
            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName & ": Error Calc Bldg Relief load.")
            End Try
        End Sub
        ''' <summary>
        ''' Builds or refreshes BaseArea, a uniform area surcharge that spreads the slab weight plus
        ''' active footing loads over the footing-grid outline, once per stage.
        ''' </summary>
        Public Sub GenerateBuildingMat(OptionCalcLoadsB As Boolean, ByRef p3 As Project3D_Deep)
            'Called from MOD_Building to wrap elements in a solid part
            '     pl is to correct slight discrepancies...
            Dim Pl As Double
            ' Any runtime error jumps to L0 and leaves the sub quietly, possibly with BaseArea
            ' half updated.
            On Error GoTo L0
            If UseBaseSlab = False Then
                Exit Sub
            End If
            ' ST is the highest stage index. BaseArea is created when missing and rebuilt when its
            ' stage arrays are shorter, so it always covers stages 0..ST.
            Dim ST As Integer = Me.IsActive.GetUpperBound(0)
            If BaseArea Is Nothing Then
                BaseArea = New UniformAreaSurcharge(0, ST, 0, 0, Foot(0, 0).z, 0, 1, "Building base " & Me.Name)
                BaseArea.MyColor = Color.DarkGray
            Else
                Dim X As Integer
                X = BaseArea.IsActive.GetUpperBound(0)
                If X < ST Then
                    'Redim
                    BaseArea = New UniformAreaSurcharge(0, ST, 0, 0, Foot(0, 0).z, 0, 1, "Building base " & Me.Name)
                End If
                BaseArea.MyColor = Color.DarkGray
            End If
            'Calculate area...
            Dim nX, nY As Integer
            Dim X0, Y0 As Integer
            Dim N As Integer
            nX = Me.Foot.GetUpperBound(0)
            nY = Me.Foot.GetUpperBound(1)
            ' Outline points are the footing-grid boundary plus the starting corner repeated: 2nX
            ' + 2nY + 1 points. With nX = 2 and nY = 1 that is 7 points, ending back at Foot(0,0).
            N = (nX) + (nY) * 2 + (nX)
            ReDim BaseArea.X(N)
            ReDim BaseArea.Y(N)
            ' Walk order: bottom row left to right, right column up, top row right to left, left
            ' column down to the start.
            N = -1
            For X0 = 0 To nX
                N = N + 1
                BaseArea.X(N) = Me.Foot(X0, 0).x
                BaseArea.Y(N) = Me.Foot(X0, 0).y
            Next
            For Y0 = 1 To nY
                N = N + 1
                BaseArea.X(N) = Me.Foot(nX, Y0).x
                BaseArea.Y(N) = Me.Foot(nX, Y0).y
            Next
            For X0 = nX - 1 To 0 Step -1
                N = N + 1
                BaseArea.X(N) = Me.Foot(X0, nY).x
                BaseArea.Y(N) = Me.Foot(X0, nY).y
            Next
            For Y0 = nY - 1 To 0 Step -1
                N = N + 1
                BaseArea.X(N) = Me.Foot(0, Y0).x
                BaseArea.Y(N) = Me.Foot(0, Y0).y
            Next
            'Calculate Weights
            Dim Area As Double
            Dim w As Double
            ' Slab self-weight is the outline area times the first concrete's unit weight times
            ' the slab thickness FloorTBase.
            Area = Region_Area(BaseArea.X, BaseArea.Y, True)
            w = Area * Concrete(0).g * Me.FloorTBase
            If Me.nBasement > 0 Then
                Pl = Hb
            End If
            Dim PcapBase As Double
            Dim i, j As Integer
            ' Loads are filled only when requested; otherwise the outline is refreshed and the
            ' per-stage qZ and Z stay as they were.
            If OptionCalcLoadsB = True Then
                For X0 = 0 To Me.IsActive.GetUpperBound(0)
                    'ST Activations
                    BaseArea.IsActive(X0) = Me.IsActive(X0)
                    ' Each stage starts from the slab weight and adds the load of each footing
                    ' active at that stage.
                    PcapBase = w
                    For i = 0 To nX
                        For j = 0 To nY
                            If Me.Foot(i, j).IsActive(X0) = True Then
                                PcapBase = PcapBase + Me.Foot(i, j).P(X0)
                            End If
                        Next j
                    Next i
                    ' For example, area 200, slab weight 2400 and footing loads 7600 give qZ =
                    ' 10000 / 200 = 50.
                    BaseArea.qZ(X0) = PcapBase / Area
                    ' Surcharge level is the slab underside, lowered by Hb when there are
                    ' basements.
                    BaseArea.Z(X0) = Me.GradeEL - Me.FloorTBase - Pl
                Next X0
            End If
            Exit Sub
L0:
        End Sub
        ''' <summary>
        ''' Recomputes building loads for stages 0..nST and then regenerates the base mat with
        ''' loads. The optional reset clears only stage nST first.
        ''' </summary>
        Public Sub Calc_LoadsGenMat(ByRef P3 As Project3D_Deep, ByRef nST As Integer, ByRef MyI As ProjectInformation, Optional OptResetLoads As Boolean = False)
            If OptResetLoads = True Then
                Me.Reset_BuildingLoads(nST)
            End If
            Dim X As Integer
            For X = 0 To nST
                ' The second argument is True only for stage 0.
                Me.CALC_BuildingLoads(X, X = 0, MyI, P3)
            Next
            GenerateBuildingMat(True, P3)
        End Sub
        ''' <summary>
        ''' Returns the footing-grid boundary as an open loop of 2nX + 2nY vertices, with no
        ''' repeated start point. By default the vertices are made relative to the building's
        ''' bottom-left reference node.
        ''' </summary>
        Public Function GeneratePerimeterNodes(Optional ReferenceToBuildingStart As Boolean = True) As List(Of Vertex)
            Dim PerimLst As New List(Of Vertex)
            'Generate list of perimeter vertexes...
            Dim nX, nY As Integer
            Dim X0, Y0 As Integer
            Dim N As Integer
            nX = Me.Foot.GetUpperBound(0)
            nY = Me.Foot.GetUpperBound(1)
            ' Upper bound is one less than in GenerateBuildingMat because the left column stops at
            ' Y0 = 1. For nX = 2 and nY = 1 this gives 6 vertices.
            N = (nX) + (nY) * 2 + (nX) - 1
            Dim X(N) As Double
            Dim Y(N) As Double
            N = -1
            For X0 = 0 To nX
                N = N + 1
                X(N) = Me.Foot(X0, 0).x
                Y(N) = Me.Foot(X0, 0).y
            Next
            For Y0 = 1 To nY
                N = N + 1
                X(N) = Me.Foot(nX, Y0).x
                Y(N) = Me.Foot(nX, Y0).y
            Next
            For X0 = nX - 1 To 0 Step -1
                N = N + 1
                X(N) = Me.Foot(X0, nY).x
                Y(N) = Me.Foot(X0, nY).y
            Next
            For Y0 = nY - 1 To 1 Step -1
                N = N + 1
                X(N) = Me.Foot(0, Y0).x
                Y(N) = Me.Foot(0, Y0).y
            Next
            If ReferenceToBuildingStart = True Then
                Dim Pref As Vertex
                Pref = Me.GetBottomLeftReferenceNode
                For X0 = 0 To N
                    X(X0) += -Pref.x
                    Y(X0) += -Pref.y
                Next X0
            End If
            Dim V As Vertex
            For X0 = 0 To N
                V = New Vertex(X(X0), Y(X0))
                PerimLst.Add(V)
            Next X0
            Return PerimLst
        End Function
        ''' <summary>
        ''' Adds a stage to all results.
        ''' </summary>
        Public Sub AddStage(ByVal nST As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Dim i, j, k As Object
            Dim m As Object 'Edges
            ' Grows the activation array to index nST and keeps the earlier stages. Then each
            ' element group is extended in its own Try, so a failure in one group does not stop
            ' the others.
            ReDim Preserve Me.IsActive(nST)
            'Foot stage
            Try
                Dim nX As Integer = Foot.GetUpperBound(0)
                Dim nY As Integer = Foot.GetUpperBound(1)
                For i = 0 To nX
                    For j = 0 To nY
                        Foot(i, j).Add_Stage(DS)
                    Next j
                Next i
            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName & ": ERROR REDIMENSIONING STAGES FOR BUILDING FOOTINGS")
            End Try
            'Base matt stage...
            Try
                ' The new base-mat slot takes the previous stage's activation, pressure and level.
                ' A missing BaseArea is skipped by the empty Catch.
                ReDim Preserve BaseArea.IsActive(nST)
                ReDim Preserve BaseArea.qZ(nST)
                ReDim Preserve BaseArea.Z(nST)
                'copy previous stage!!!
                BaseArea.IsActive(nST) = BaseArea.IsActive(nST - 1)
                BaseArea.qZ(nST) = BaseArea.qZ(nST - 1)
                BaseArea.Z(nST) = BaseArea.Z(nST - 1)
            Catch ex As Exception
            End Try
            'Floor stage
            Try
                Dim nX As Integer = Floors.GetUpperBound(0)
                Dim nY As Integer = Floors.GetUpperBound(1)
                Dim n As Integer = Floors.GetUpperBound(2)
                For k = 0 To n
                    For i = 0 To nX
                        For j = 0 To nY
                            Try
                                ' Floors whose X array cannot be read are resized with 3 as the
                                ' second size argument.
                                m = Floors(i, j, k).X.GetUpperBound(0)
                            Catch ex As Exception
                                m = 3
                            End Try
                            Floors(i, j, k).Redim_ForStages(nST, m)
                        Next j
                    Next i
                Next k
            Catch ex As Exception
            End Try

            'Column stage
            Try
                Dim nX As Integer = Columns.GetUpperBound(0)
                Dim nY As Integer = Columns.GetUpperBound(1)
                Dim n As Integer = Columns.GetUpperBound(2)
                For k = 0 To n
                    For i = 0 To nX
                        For j = 0 To nY
                            Columns(i, j, k).Redim_ForStages(nST)
                        Next j
                    Next i
                Next k
            Catch ex As Exception
            End Try
            'Beams
            Try
                Dim nX As Integer = Beams.GetUpperBound(0)
                For i = 0 To nX
                    Try
                        ' Beams whose SupportsItems cannot be read are resized with 0 as the
                        ' second size argument.
                        m = Beams(i).SupportsItems.GetUpperBound(0)
                    Catch ex As Exception
                        m = 0
                    End Try
                    Beams(i).Redim_ForStages(nST, m)
                Next i
            Catch ex As Exception
            End Try
            'Walls
            Try
                Dim nX As Integer = Walls.GetUpperBound(0)
                For i = 0 To nX
                    ReDim Preserve Walls(i).IsActive(nST)
                Next i
            Catch ex As Exception
            End Try
            'Copy from old condition
            Try
                ' Runs only after all arrays reach nST, so the new stage can be filled as a copy
                ' of stage nST - 1.
                CopyStage(nST - 1, nST, DS, P3)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Appends a stage when n equals the old last index nOLD. Otherwise it appends and shifts
        ''' stages n..nOLD up by one.
        ''' </summary>
        Public Sub InsertStage(ByRef n As Integer, ByRef nOLD As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            If n = nOLD Then
                'Append...
                AddStage(nOLD + 1, DS, P3)
            Else
                Dim OldCrd As Integer
                'ADD with shift
                AddStage(nOLD + 1, DS, P3)
                ' Copies run from the top down so each source is read before it is overwritten.
                ' For n = 1 and nOLD = 3 the order becomes 0, 1, 1, 2, 3, and the new stage 2
                ' starts as a copy of stage 1.
                For OldCrd = nOLD To n + 1 Step -1
                    CopyStage(OldCrd - 1, OldCrd, DS, P3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Inserts after stage MyN, growing the arrays by one only while their upper bound is below
        ''' DS.GetNumberOfStages.
        ''' </summary>
        Public Sub InsertStage(ByVal MyN As Integer,
                               ByRef DS As DesignSection,
                               ByRef P3 As Project3D_Deep)
            Dim OldCrd As Integer
            Dim NO As Integer = Me.IsActive.GetUpperBound(0)
            'Append a result for excavation
            Try
                If Me.IsActive.GetUpperBound(0) < DS.GetNumberOfStages Then
                    AddStage(NO + 1, DS, P3)
                End If
            Catch ex As Exception
            End Try
            ' The downward shift runs whether or not a stage was added, from the old last index NO
            ' down to MyN + 1.
            For OldCrd = NO To MyN + 1 Step -1
                CopyStage(OldCrd - 1, OldCrd, DS, P3)
            Next
        End Sub
#End Region
#Region "Overloads"

#End Region
#Region "Functions"

#End Region
    End Class
End Module

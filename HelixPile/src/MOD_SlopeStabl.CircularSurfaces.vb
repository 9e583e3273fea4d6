' Builds the trial slip surfaces for the slope-stability search as point lists xs/ys, with
' per-segment narm values, and holds the search defaults and the check that swaps the Bishop
' method for the general limit-equilibrium method. The GenerateSlipSurface overloads pick a
' generator (simple circle, circle with active/passive wedges, block, or user surface). The
' multi-ground-line overload and the custom variant then clamp the points under the ground. The
' same arrays then pass in place through tension-crack adjustment, wall-point removal and
' insertion, and soil-zone point insertion. The circle generators find where the circle meets the
' ground through SurfaceCircleInter or SurfaceCircleInterNew.
Imports HelixPile.Mod_Math
Imports HelixPile.MODstages
Imports HelixPile.MODgraphs
Imports HelixPile.ModBorings
Imports HelixPile.MODSection
Imports HelixPile.Modutil
Imports HelixPile.MODsoils
Imports TopoMarkMapProjections.TopoMark
Imports GMap.NET.MapProviders
Imports DeepSoilLib2
Imports TopoMarkMapProjections

Partial Module MOD_SlopeStabl

    ''' <summary>
    ''' Fills S with the default search settings. Rf_EL is the only value taken from the design, so
    ''' DS.Staging(0) must exist before this is called.
    ''' </summary>
    Sub DefaultSlopeSearch(ByRef S As SlopeSearch, ByRef DS As DesignSection)

        S.A_act = 30
        S.A_pas = 60
        S.IncludeAct = False
        S.IncludePas = False
        S.nIter = 100
        S.nR = 5
        S.nX = 5
        S.nY = 5
        S.nMIN = 10
        S.xL = -20
        S.xR = 20
        S.yB = 0
        S.yT = 40
        S.R_FinType = 0
        S.R_StartType = 0
        ' Wall Top minus L minus 10, e.g. Top 0 and L 12 give Rf_EL = -22.
        S.Rf_EL = DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L - 10
        S.Rf_StrP = 10
        S.Rs_FromBot = 0
        S.Rs_FromSub = 5
        S.SUP_Type = 1
        S.TOL = 0.01
        S.UseWallShear = True
        S.UseWallVult = False
        S.Type = 0

        ' DX is the target x spacing that GenerateSimpleCircleSlip divides each side of the wall
        ' by, so it must not be zero.
        S.DX = 5
        S.nX = 5
        S.nY = 5
        S.nR = 5
        S.VER_Ndiv = 30
        S.VER_Type = 1

        S.L3D_Type = 2
        S.L3D_Ymin = -10
        S.L3D_Yplus = 10

    End Sub
    ''' <summary>
    ''' Leaves S with a single default element at index 0, dropping any surfaces it held.
    ''' </summary>
    Sub SetDefaultSlopeSurface(ByRef S As SlopeSurface())
        '---------------------------------------------------------------------
        ReDim S(0)

    End Sub
#Region "Circular surfaces"

    ''' <summary>
    ''' Used before analysis: when Slope_ExamineBishopNotApplicable reports a conflict, the method
    ''' is switched to Type 1 and the user is warned, in Italian when LangNumber is 1. In silent
    ''' mode the switch still happens, with no message.
    ''' </summary>
    Sub ChangeBishopSettingsIfApplicable(ByRef S As SlopeSearch)
        Dim tempTitle As String
        Dim tempText As String

        If Slope_ExamineBishopNotApplicable(S) = True Then
            tempTitle = MyProgName & ":  Warning"
            tempText = "Bishop method was used with non-circular failure surface. Analysis method changed to general-limit-equilibrium. Please review input settings."
            If LangNumber = 1 Then
                tempTitle = MyProgName & ":  Avviso"
                tempText = "E' stato scelto il metodo di Bishop in presenza di superficie di rottura non circolare. Il metodo viene automaticamente modificato usando il metodo GLE. Si prega di rivedere i parametri di calcolo"
            End If
            If RunInSilentMode = False Then MsgBox(tempText, vbOKOnly, tempTitle)
            S.Type = 1
        End If
    End Sub

    ''' <summary>
    ''' Only Type 0 can be flagged. It is rejected when block analysis, a user surface or either
    ''' wedge is enabled, each of which gives a non-circular surface. Every other case, including
    ''' any other Type, returns False.
    ''' </summary>
    Function Slope_ExamineBishopNotApplicable(ByRef S As SlopeSearch) As Boolean
        '---------------------------------------------------------------------
        'determina se per la analisi progettate il metodo di bishop non è ammissibile
        '---------------------------------------------------------------------
        Slope_ExamineBishopNotApplicable = False
        If S.Type = 0 Then
            If S.UseBlockAnalysis = True Then
                Return True
            ElseIf S.UseUserSurface = True Then
                Return True
            ElseIf S.IncludeAct Or S.IncludePas Then
                'wedge analysis: bishop not applicable
                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' Builder driven by a single Stage: only DR_Side -1 and 1 produce a surface; with any other
    ''' value the arrays reach the adjustment steps unchanged. TensionCrackExists stays True for a
    ''' plain circle and becomes False once wedges are added, and the flag then steers
    ''' InsertWall_PointsForWalls. The NoWall_* variables are only declared here, so the wall
    ''' insertion receives their defaults (False and 0).
    ''' </summary>
    Sub GenerateSlipSurface(ByRef MyN As Integer, ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double,
                            ByRef S As SlopeSearch, ByRef ST As Stage, Xc As Double, Yc As Double, R As Double, DR_Side As Integer,
                            ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef tempUserCode As General_SoilCode,
                            ByRef UseCustomLineMode As Boolean, ByRef MySoils As List(Of Soil), ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep)
        '---------------------------------------------------------------------
        'Aggiunge alla superficie circolare le superfici dolla spinta attiva e passiva
        'in modo da formare una superficie unica usta per la verifica
        '---------------------------------------------------------------------
        Dim TensionCrackExists As Boolean = True
        Dim NoWall_xi As Boolean
        Dim NoWall_xe As Double
        Dim NoWall_yi As Boolean
        Dim NoWall_ye As Double
        'Choose slip surface type
        If DR_Side = -1 Then
            If S.IncludeAct = False And S.IncludePas = False Then
                'simple circle
                GenerateSimpleCircleSlip(MyN, xs, ys, narm, S, ST, Xc, Yc, R, DR_Side, DS, P3)
            Else
                TensionCrackExists = False
                'add act-pas wedges
                GenerateWedgeCircleSlip(MyN, xs, ys, narm, S, ST, Xc, Yc, R, DR_Side, MyW, P3)
            End If
        End If
        If DR_Side = 1 Then
            If S.IncludeAct = False And S.IncludePas = False Then
                'simple circle
                GenerateSimpleCircleSlip(MyN, xs, ys, narm, S, ST, Xc, Yc, R, DR_Side, DS, P3)
            Else
                'add act-pas wedges
                GenerateWedgeCircleSlip(MyN, xs, ys, narm, S, ST, Xc, Yc, R, DR_Side, MyW, P3)
                TensionCrackExists = False

            End If
        End If
        'Adjust slip surface with tension crack
        TensionCrack_AdjustSurface(xs, ys, DS, tempUserCode, MyB, MyN, MySoils, S, DR_Side, UseCustomLineMode, UseSlopeCodeB, P3)
        'Insert Walls Points
        InsertWall_PointsForWalls(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS, TensionCrackExists, NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye)

        'Insert Soil-zones points
        'Agg. il 19.5.2022
        InsertPointsForSoilZonesCustomLinesEtc(xs, ys, narm, DS, MyN, UseCustomLineMode, MyB)

    End Sub


    ''' <summary>
    ''' Main builder for multiple ground lines. A user surface, or OptionForceCustomSurface, takes
    ''' priority over block analysis, which takes priority over circles. After generation the points
    ''' are clamped under the ground, then the tension-crack, wall and soil-zone steps run, with
    ''' wall removal done both before and after the insertions. TensionCrackExists ends False for
    ''' custom and block surfaces and True for circles, with or without wedges.
    ''' </summary>
    Sub GenerateSlipSurface(ByRef MyN As Integer, ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double, ByRef S As SlopeSearch, ByRef ST As Stage,
                            Xc As Double, Yc As Double, R As Double, DR_Side As Integer, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef Xground() As Double, ByRef Zground() As Double,
                           ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef UseCustomLineMode As Boolean, ByRef PWL As Dpoint, ByRef PWR As Dpoint, ByRef AngleAct As Double, ByRef AnglePas As Double, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef OptionForceCustomSurface As Boolean, ByRef p3 As Project3D_Deep)
        '---------------------------------------------------------------------
        'Aggiunge alla superficie circolare le superfici dolla spinta attiva e passiva
        'in modo da formare una superficie unica usta per la verifica
        'Aggiornata il 9.3.2019 per supportare le ground-surface multiple
        '---------------------------------------------------------------------
        Dim TensionCrackExists As Boolean = True
        Dim Ht As Double 'quota della superficie
        Dim NoWall_xi As Boolean
        Dim NoWall_xe As Double
        Dim NoWall_yi As Boolean
        Dim NoWall_ye As Double
        '--------------------------------------
        'Choose slip surface type
        If S.UseUserSurface Or OptionForceCustomSurface = True Then
            TensionCrackExists = False
            ' Custom surfaces do not use Xc, Yc or R to build the points, and narm is not passed
            ' to the generator.
            GenerateCustomSurface(MyN, xs, ys, Xground, Zground, S, DS, CustomFailureSurface, DR_Side)
        ElseIf S.UseBlockAnalysis = True Then
            TensionCrackExists = False
            '----------------------------------------
            GenerateBlockSurface(MyN, xs, ys, narm, S, Xc, Yc,
                                 R, DR_Side, Xground, Zground, DS, PWL, PWR, AngleAct, AnglePas,
                                 NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye, p3)
            '----------------------------------------
        Else

            ' DR_Side 0 is treated as the left side here; any value above 1 or below -1 leaves the
            ' arrays as passed in before clamping.
            If DR_Side = -1 Or DR_Side = 0 Then
                If S.IncludeAct = False And S.IncludePas = False Then
                    'simple circle
                    GenerateSimpleCircleSlip(MyN, xs, ys, narm, S, Xc, Yc, R, DR_Side, Xground, Zground, DS, p3)
                Else
                    ' In this overload wedge surfaces keep TensionCrackExists True, unlike the
                    ' single-stage overload, where wedges set it False.
                    TensionCrackExists = True
                    'add act-pas wedges
                    GenerateWedgeCircleSlipNEW(MyN, xs, ys, narm, S, Xc, Yc,
                                            R, DR_Side, Xground, Zground, DS, AngleAct, AnglePas,
                                            NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye, p3)
                End If
            End If
            If DR_Side = 1 Then
                If S.IncludeAct = False And S.IncludePas = False Then
                    'simple circle
                    GenerateSimpleCircleSlip(MyN, xs, ys, narm, S, Xc, Yc, R, DR_Side, Xground, Zground, DS, p3)
                Else
                    'add act-pas wedges
                    GenerateWedgeCircleSlipNEW(MyN, xs, ys, narm, S, Xc, Yc,
                                               R, DR_Side, Xground, Zground, DS, AngleAct, AnglePas,
                                               NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye, p3)
                    TensionCrackExists = True
                End If
            End If
        End If

        '---------------------------------------------------------------------------------
        'Check surface points are all under ground
        '---------------------------------------------------------------------------------
        Dim i As Integer
        Dim iNext As Integer
        Dim iPrev As Integer
        Dim idxMax As Integer
        Dim nMax As Integer
        iPrev = 0
        ' The far end point (the last point for a left slope, the first for a right slope) is left
        ' out of the plain clamp and handled below. E.g. with 11 points a left slope clamps
        ' indices 0-9 and treats index 10 separately; a right slope clamps 1-10 and treats index
        ' 0.
        iNext = xs.GetUpperBound(0)
        If DR_Side <= 0 Then
            idxMax = iNext - 1
            nMax = iNext
        End If
        If DR_Side > 0 Then
            iPrev = 1
            idxMax = iNext
            nMax = 0
        End If

        ' Each point is lowered to the ground height at its x, so none stays above ground; points
        ' already below keep their depth.
        For i = iPrev To idxMax
            Ht = Y_SurfaceGeneral(MyN, xs(i), DS, p3)
            ys(i) = Math.Min(ys(i), Ht)
        Next

        ' If the end point matches, to 3 decimals, the first point of stage 0's right surface, its
        ' x is snapped to that exact value. If a right wall is used and it matches stage 1's, x is
        ' snapped to the 3-decimal rounded value. In both cases its y is left as generated.
        If DR_Side <= 0 Then
            'Left slope
            If Math.Round(xs(nMax), 3) = Math.Round(DS.Staging(0).S(MyN).SurfaceR(0).X, 3) Then
                '31.12.2019
                xs(nMax) = DS.Staging(0).S(MyN).SurfaceR(0).X
            ElseIf DS.UseRightWall = True AndAlso Math.Round(xs(nMax), 3) = Math.Round(DS.Staging(1).S(MyN).SurfaceR(0).X, 3) Then
                '31.12.2019
                xs(nMax) = Math.Round(DS.Staging(1).S(MyN).SurfaceR(0).X, 3)
            Else
                ' Otherwise the point is clamped unless it sits on a vertical ground step: two
                ' ground points with the same x, matching the end point to 4 decimals, with ys at
                ' or above the lower and below the upper elevation. E.g. Xground(3)=Xground(4)=2.0
                ' with Zground 5 and 10: ys 7 jumps to 98 unclamped, while ys 10 goes through the
                ' Min with the height at x 2.0.
                Ht = Y_SurfaceGeneral(MyN, xs(nMax), DS, p3)
                For i = 1 To Xground.GetUpperBound(0)
                    If Math.Round(Xground(i), 4) = Math.Round(xs(nMax), 4) Then
                        If Xground(i) = Xground(i - 1) Then
                            If ys(nMax) < Math.Max(Zground(i), Zground(i - 1)) And ys(nMax) >= Math.Min(Zground(i), Zground(i - 1)) Then
                                GoTo 98
                            End If
                        End If
                    End If
                Next
                ys(nMax) = Math.Min(ys(nMax), Ht)
            End If


        Else
            'Right slope
            If xs(nMax) = DS.Staging(0).MyWall.X Then
            ElseIf DS.UseRightWall = True AndAlso xs(nMax) = DS.Staging(1).MyWall.X Then
            Else
                ' For a right slope an end point exactly on either wall's X is left untouched;
                ' otherwise the same vertical-step test runs, scanning the ground from its last
                ' point down.
                Ht = Y_SurfaceGeneral(MyN, xs(nMax), DS, p3)
                For i = Xground.GetUpperBound(0) To 1 Step -1
                    If Math.Round(Xground(i), 4) = Math.Round(xs(nMax), 4) Then
                        If Xground(i) = Xground(i - 1) Then
                            If ys(nMax) < Math.Max(Zground(i), Zground(i - 1)) And ys(nMax) >= Math.Min(Zground(i), Zground(i - 1)) Then
                                GoTo 98
                            End If
                        End If
                    End If
                Next
                ys(nMax) = Math.Min(ys(nMax), Ht)
            End If

        End If
98:
        'Adjust slip surface with tension crack
        TensionCrack_AdjustSurface(xs, ys, DS, tempUserCode, MyB, MyN, MySoils, S, DR_Side, UseCustomLineMode, UseSlopeCodeB, p3)
        'Remove points near the walls
        RemoveWall_PointsWithinWalls(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS,
                                          TensionCrackExists, NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye)
        ' Wall removal runs before these insertions and again after them, so points added by the
        ' insertion steps are checked against the walls too.
        InsertSurface_Points(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS, TensionCrackExists, NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye, MyN)

        'Insert Walls Points
        InsertWall_PointsForWalls(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS, TensionCrackExists, NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye)
        'Insert Soil-zones points
        'Agg. il 19.5.2022
        InsertPointsForSoilZonesCustomLinesEtc(xs, ys, narm, DS, MyN, UseCustomLineMode, MyB)
        'Remove points near the walls
        RemoveWall_PointsWithinWalls(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS,
                                          TensionCrackExists, NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye)
    End Sub

    ''' <summary>
    ''' Same steps as the main builder, but the surface is always built from CustomFailureSurface.
    ''' OptionForceCustomSurface plays no part, TensionCrackExists is False throughout, and wall
    ''' removal runs once, before the insertions.
    ''' </summary>
    Sub GenerateSlipSurfaceCustom(ByRef MyN As Integer, ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double, ByRef S As SlopeSearch, ByRef ST As Stage,
                            Xc As Double, Yc As Double, R As Double, DR_Side As Integer, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef Xground() As Double, ByRef Zground() As Double,
                           ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef UseCustomLineMode As Boolean, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef OptionForceCustomSurface As Boolean, ByRef P3 As Project3D_Deep)
        '---------------------------------------------------------------------
        'Aggiornata il 9.3.2019 per supportare le ground-surface multiple
        '---------------------------------------------------------------------
        Dim TensionCrackExists As Boolean = True
        Dim Ht As Double 'quota della superficie
        Dim NoWall_xi As Boolean
        Dim NoWall_xe As Double
        Dim NoWall_yi As Boolean
        Dim NoWall_ye As Double
        '--------------------------------------
        'Choose slip surface type
        TensionCrackExists = False
        GenerateCustomSurface(MyN, xs, ys, Xground, Zground, S, DS, CustomFailureSurface, DR_Side)

        '---------------------------------------------------------------------------------
        'Check surface points are all under ground
        '---------------------------------------------------------------------------------
        Dim i As Integer
        Dim iNext As Integer
        Dim iPrev As Integer
        Dim idxMax As Integer
        Dim nMax As Integer
        iPrev = 0
        ' Same split as in GenerateSlipSurface: the far end point is excluded from the plain clamp
        ' and treated below.
        iNext = xs.GetUpperBound(0)
        If DR_Side <= 0 Then
            idxMax = iNext - 1
            nMax = iNext
        End If
        If DR_Side > 0 Then
            iPrev = 1
            idxMax = iNext
            nMax = 0
        End If

        For i = iPrev To idxMax
            Ht = Y_SurfaceGeneral(MyN, xs(i), DS, P3)
            ys(i) = Math.Min(ys(i), Ht)
        Next

        ' Same end-point rules as GenerateSlipSurface: snap to a stage surface start, keep a point
        ' lying on a vertical ground step, otherwise clamp to the ground height.
        If DR_Side <= 0 Then
            'Left slope
            If Math.Round(xs(nMax), 3) = Math.Round(DS.Staging(0).S(MyN).SurfaceR(0).X, 3) Then
                '31.12.2019
                xs(nMax) = DS.Staging(0).S(MyN).SurfaceR(0).X
            ElseIf DS.UseRightWall = True AndAlso Math.Round(xs(nMax), 3) = Math.Round(DS.Staging(1).S(MyN).SurfaceR(0).X, 3) Then
                '31.12.2019
                xs(nMax) = Math.Round(DS.Staging(1).S(MyN).SurfaceR(0).X, 3)
            Else
                Ht = Y_SurfaceGeneral(MyN, xs(nMax), DS, P3)
                For i = 1 To Xground.GetUpperBound(0)
                    If Math.Round(Xground(i), 4) = Math.Round(xs(nMax), 4) Then
                        If Xground(i) = Xground(i - 1) Then
                            If ys(nMax) < Math.Max(Zground(i), Zground(i - 1)) And ys(nMax) >= Math.Min(Zground(i), Zground(i - 1)) Then
                                GoTo 98
                            End If
                        End If
                    End If
                Next
                ys(nMax) = Math.Min(ys(nMax), Ht)
            End If


        Else
            'Right slope
            If xs(nMax) = DS.Staging(0).MyWall.X Then
            ElseIf DS.UseRightWall = True AndAlso xs(nMax) = DS.Staging(1).MyWall.X Then
            Else
                Ht = Y_SurfaceGeneral(MyN, xs(nMax), DS, P3)
                For i = Xground.GetUpperBound(0) To 1 Step -1
                    If Math.Round(Xground(i), 4) = Math.Round(xs(nMax), 4) Then
                        If Xground(i) = Xground(i - 1) Then
                            If ys(nMax) < Math.Max(Zground(i), Zground(i - 1)) And ys(nMax) >= Math.Min(Zground(i), Zground(i - 1)) Then
                                GoTo 98
                            End If
                        End If
                    End If
                Next
                ys(nMax) = Math.Min(ys(nMax), Ht)
            End If

        End If
98:
        'Adjust slip surface with tension crack
        TensionCrack_AdjustSurface(xs, ys, DS, tempUserCode, MyB, MyN, MySoils, S, DR_Side, UseCustomLineMode, UseSlopeCodeB, P3)
        'Remove points near the walls
        RemoveWall_PointsWithinWalls(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS,
                                          TensionCrackExists, NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye)
        ' Unlike GenerateSlipSurface, no second wall removal follows the insertions.
        InsertSurface_Points(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS, TensionCrackExists, NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye, MyN)

        'Insert Walls Points
        InsertWall_PointsForWalls(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS, TensionCrackExists, NoWall_xi, NoWall_yi, NoWall_xe, NoWall_ye)
        'Insert Soil-zones points
        'Agg. il 19.5.2022
        InsertPointsForSoilZonesCustomLinesEtc(xs, ys, narm, DS, MyN, UseCustomLineMode, MyB)

    End Sub

    ''' <summary>
    ''' Samples the lower half of the circle between its two ground crossings. XMIN_Count steps run
    ''' from the left crossing to the wall face MyW.X, and XMAX_Count steps run from MyW.X + MyW.W
    ''' to the right crossing, so the wall width is a single segment. When a crossing is not found
    ''' it returns False before any array is resized; MyMsg collects the reason but is not used
    ''' further here.
    ''' </summary>
    Function GenerateSimpleCircleSlip(ByRef MyN As Integer, ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double,
            ByRef S As SlopeSearch, ByRef ST As Stage, Xc As Double, Yc As Double, R As Double, DR_Side As Integer, ByRef MyW As WallInstance, ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep) As Boolean
        '----------------------------------------------------------------------
        'cerchio semplice, non viene aggiunta la spinta attiva o passiva
        Dim Ang1 As Double 'angolo di partenza sul cerchio
        Dim Ang2 As Double 'angolo di arrivo sul cerchio
        Dim i As Integer
        Dim OK As Boolean = False
        Dim MyMsg As String = " " & vbCrLf
        'Calcola il punto di max e di min del cerchio (x1,y1) , (x2,y2)
        Dim xmin As Double = Xc - R
        Dim xmax As Double = Xc + R
        Dim x1 As Double
        Dim y1 As Double
        Dim ang1_Freturn As Boolean
        Dim x2 As Double
        Dim y2 As Double
        Dim ang2_Freturn As Boolean
        Dim YS_MIN As Double
        Dim DX_Left As Double
        Dim DX_Right As Double
        Dim XMIN_Count As Double
        Dim XMAX_Count As Double
        'Calculate left-point on circle
        YS_MIN = Y_Surface(MyN, xmin, ST, MyW, P3, False)
        If Yc <= YS_MIN Then
            Ang1 = Math.PI
            x1 = xmin
            OK = True
        Else
            ang1_Freturn = True
            ' Otherwise the crossing is searched on the stage's left ground line; only x1 is used
            ' below, since every y is recomputed from the circle.
            OK = SurfaceCircleInter(ang1_Freturn, ST, Xc, Yc, R, x1, y1, Ang1)
            If OK = False Then
                MyMsg = MyMsg & "Left intersection point not found" & vbCrLf
                GoTo 98
            End If
        End If
        'Calculate right-point on circle
        YS_MIN = Y_Surface(MyN, xmax, ST, MyW, P3, False)
        If Yc <= YS_MIN Then
            Ang2 = 2 * Math.PI
            x2 = xmax
            OK = True
        Else
            ang2_Freturn = False
            OK = SurfaceCircleInter(ang2_Freturn, ST, Xc, Yc, R, x2, y2, Ang2)
            If OK = False Then
                MyMsg = MyMsg & "Right intersection point not found" & vbCrLf
                GoTo 98
            End If
        End If
        'Calculate number of points on x-axe
        XMIN_Count = Math.Max(Int((MyW.X - x1) / S.DX), 5)
        XMAX_Count = Math.Max(Int((x2 - (MyW.X + MyW.W)) / S.DX), 5)
        ' Both counts are already at least 5, so this only runs when nX exceeds 10; e.g. nX 14
        ' with counts 5 and 5 gives XMIN_Count Int(14/5)=2 and XMAX_Count 12.
        If XMIN_Count + XMAX_Count < S.nX Then
            XMIN_Count = Int(S.nX / XMIN_Count)
            XMAX_Count = S.nX - XMIN_Count
        End If
        'Calculate Delta-X
        DX_Left = (MyW.X - x1) / XMIN_Count
        DX_Right = (x2 - (MyW.X + MyW.W)) / XMAX_Count
        'Redim surface arrays
        ReDim xs(XMIN_Count + XMAX_Count + 1)
        ReDim ys(XMIN_Count + XMAX_Count + 1)
        'Assign x0,y0,xc,yc,r  point on circle
        xs(0) = x1
        ' The minus root picks the lower half of the circle: y = Yc - sqrt(R^2 - (x - Xc)^2).
        ys(0) = -Math.Sqrt(R ^ 2 - (xs(0) - Xc) ^ 2) + Yc
        'Assign x,y points left to x=0
        For i = 1 To XMIN_Count
            xs(i) = xs(i - 1) + DX_Left
            ys(i) = -Math.Sqrt(R ^ 2 - (xs(i) - Xc) ^ 2) + Yc
        Next
        'Assign x,y points right to x=0
        xs(XMIN_Count + 1) = MyW.X + MyW.W
        ys(XMIN_Count + 1) = -Math.Sqrt(R ^ 2 - (xs(XMIN_Count + 1) - Xc) ^ 2) + Yc
        For i = XMIN_Count + 2 To XMIN_Count + XMAX_Count + 1
            xs(i) = xs(i - 1) + DX_Right
            ' Abs keeps the root real when the summed DX_Right steps leave the last x a hair
            ' outside the circle, where R^2 - (x - Xc)^2 would be slightly negative.
            ys(i) = -Math.Sqrt(Math.Abs(R ^ 2 - (xs(i) - Xc) ^ 2)) + Yc
        Next
        'Set narm()
        ReDim narm(XMIN_Count + XMAX_Count)
        For i = 0 To XMIN_Count + XMAX_Count
            narm(i) = 0
        Next i
98:
        GenerateSimpleCircleSlip = OK
    End Function


    ''' <summary>
    ''' Finds one circle-ground crossing on a stage's ground line: LookLeft True searches SurfaceL
    ''' and False searches SurfaceR. Either line is scanned from index 0 upward, and the first
    ''' segment Circle_InterLine reports as crossed wins. When no segment is crossed and the circle
    ''' reaches past the line's outer end, that end is extended horizontally by 5*rc at its
    ''' elevation and tested as well. Returns False when neither finds a crossing.
    ''' </summary>
    Function SurfaceCircleInter(ByRef LookLeft As Boolean, ByRef ST As Stage,
                                ByRef xc As Double, ByRef yc As Double, rc As Double,
                                ByRef xi As Double, ByRef yi As Double, ByRef ang As Double) As Boolean
        '--------------------------------------------------------------
        'Trova un punto di intersezione fra cerchio e superficie del terreno
        'x1,y1,xc,yc,r: punto sul cerchio
        'LookLeft: se cerca la intersezione sul lato sinistro o destro
        'xi,yi: punto di intersezione tra cerchio e superficie del terreni
        '--------------------------------------------------------------
        SurfaceCircleInter = False
        Dim i As Integer
        Dim imax As Integer
        Dim x03 As Double
        Dim y03 As Double
        Dim x04 As Double
        Dim y04 As Double
        Dim x01 As Double
        Dim y01 As Double
        Dim x02 As Double
        Dim y02 As Double
        Dim ang1 As Double
        Dim OK As Boolean
        Dim OKex As Boolean 'cerca la intersezione con l'estremità della linea
        OK = False
        'trova la intersezine esterna
        If LookLeft = True Then
            'direzione di ricerca verso destra
            '---------------------------------------
            imax = ST.SurfaceL.GetUpperBound(0)
            ' A line with a single point has imax 0, so this loop is skipped and only the
            ' extension test below can find a crossing.
            For i = 0 To imax - 1
                'Genera il segmento di retta della superficie di taglio su cui cercare
                'l'intersezione con il cerchio
                x03 = ST.SurfaceL(i).X : y03 = ST.SurfaceL(i).Y
                x04 = ST.SurfaceL(i + 1).X : y04 = ST.SurfaceL(i + 1).Y
                x01 = x03 : y01 = y03
                x02 = x04 : y02 = y04
                'punto usato per la ricerca di intersezione
                ang1 = OKex
                'ricerca della intersezione cerchio linea
                OK = Circle_InterLine(x01, y01, x02, y02, xc, yc, rc, xi, yi, ang1)
                OKex = ang1
                x04 = x02 : y04 = y02
                x03 = x01 : y03 = y01
                If OK = True Then
                    'intersezione trovata
                    SurfaceCircleInter = True
                    ang = OKex
                    GoTo 98
                End If
            Next
            '----------------------------------------------------
            'Se la radice del cerchio supera il punto iniziale della linea del terreno
            If xc - rc < ST.SurfaceL(0).X Then
                x01 = ST.SurfaceL(0).X - 5 * rc
                y01 = ST.SurfaceL(0).Y
                x02 = ST.SurfaceL(0).X
                y02 = ST.SurfaceL(0).Y
                'punto usato per la ricerca di intersezione
                ang1 = OKex
                'ricerca della intersezione cerchio linea
                OK = Circle_InterLine(x01, y01, x02, y02, xc, yc, rc, xi, yi, ang1)
                OKex = ang1
                If OK = True Then
                    'intersezione trovata
                    SurfaceCircleInter = True
                    ang = OKex
                End If

            End If
            '----------------------------------
        Else
            'direzione di ricerca verso sinistra
            imax = ST.SurfaceR.GetUpperBound(0)
            For i = 0 To imax - 1
                'Genera il segmento di retta della superficie di taglio su cui cercare
                'l'intersezione con il cerchio
                x03 = ST.SurfaceR(i).X : y03 = ST.SurfaceR(i).Y
                x04 = ST.SurfaceR(i + 1).X : y04 = ST.SurfaceR(i + 1).Y
                x01 = x03 : y01 = y03
                x02 = x04 : y02 = y04
                'punto usato per la ricerca di intersezione
                ang1 = OKex
                'ricerca della intersezione cerchio linea
                OK = Circle_InterLine(x01, y01, x02, y02, xc, yc, rc, xi, yi, ang1)
                OKex = ang1
                x04 = x02 : y04 = y02
                x03 = x01 : y03 = y01
                If OK = True Then
                    'intersezione trovata
                    SurfaceCircleInter = True
                    ang = OKex
                    GoTo 98
                End If
            Next
            '-----------------
            'Se la radice del cerchio supera il punto iniziale della linea del terreno
            If xc + rc > ST.SurfaceR(imax).X Then
                x01 = ST.SurfaceR(imax).X + 5 * rc
                y01 = ST.SurfaceR(imax).Y
                x02 = ST.SurfaceR(imax).X
                y02 = ST.SurfaceR(imax).Y
                'punto usato per la ricerca di intersezione
                ang1 = OKex
                'ricerca della intersezione cerchio linea
                OK = Circle_InterLine(x01, y01, x02, y02, xc, yc, rc, xi, yi, ang1)
                OKex = ang1
                If OK = True Then
                    'intersezione trovata
                    SurfaceCircleInter = True
                    ang = OKex
                End If
            End If
            '-----------------------------------------
        End If
98:
    End Function

    ''' <summary>
    ''' Collects crossings of the circle with a multi-point ground line Xground/Zground, walking its
    ''' segments from the left (StartFromLeft True) or from the right, and stops once two or more
    ''' points are stored. Crossings above the circle center are replaced by the circle's horizontal
    ''' end at center height, so the stored points bound the lower arc. When the walk finds fewer
    ''' than two, level extensions beyond the first and last ground points are tried. Returns True
    ''' if at least one point was stored, so callers cannot rely on getting a pair.
    ''' </summary>
    Function SurfaceCircleInterNew(ByRef StartFromLeft As Boolean,
                                ByRef xc As Double, ByRef yc As Double, rc As Double,
                                ByRef xi() As Double, ByRef yi() As Double,
                                ByRef ang() As Double, ByRef Xground() As Double, ByRef Zground() As Double) As Boolean
        '--------------------------------------------------------------
        'Trova uno à più punti di intersezione fra cerchio e superficie del terreno
        'StartFromLeft: se cerca la intersezione partendo dal lato sinistro o destro
        'xi,yi: punti di intersezione tra cerchio e superficie del terreni
        'returned: xi,yi
        '--------------------------------------------------------------
        SurfaceCircleInterNew = False
        Dim x01 As Double, xi_f() As Double
        Dim y01 As Double, yi_f() As Double
        Dim x02 As Double
        Dim y02 As Double
        Dim ang_f() As Double
        Dim xi_e As Double
        Dim yi_e As Double
        Dim ang_e As Double
        Dim i As Integer
        Dim LastIdx As Integer
        Dim PrevIdx As Integer
        Dim EndIdx As Integer
        Dim iLast_Touch As Integer
        Dim j As Integer
        Dim idx As Integer
        Dim x03 As Double
        Dim y03 As Double
        Dim x04 As Double
        Dim y04 As Double
        Dim ang1_f As Boolean
        Dim Hfound As Boolean
        Hfound = False
        'trova la intersezine esterna
        LastIdx = Xground.GetUpperBound(0)
        Dim ImpostoPrevTouch_Xground As Integer = -1
        iLast_Touch = -1
        ' From the right, i starts at the last segment and steps down, so points are stored
        ' rightmost segment first; within a segment they keep the order Circle_InterLine returns.
        If StartFromLeft = True Then
            PrevIdx = 0
            EndIdx = LastIdx - 1
            j = 1
        Else
            PrevIdx = LastIdx - 1
            EndIdx = 0
            j = -1
        End If
        For i = PrevIdx To EndIdx Step j
            x03 = Xground(i) : y03 = Zground(i)
            x04 = Xground(i + 1) : y04 = Zground(i + 1)
            x01 = x03 : y01 = y03
            x02 = x04 : y02 = y04
            'punto usato per la ricerca di intersezione
            ang1_f = False
            'ricerca della intersezione cerchio linea
            If Circle_InterLine(x01, y01, x02, y02, xc, yc, rc, xi_f, yi_f, ang_f, ang1_f) = True Then
                'intersezione trovata
                '---------------------------------------------------------------------
                'Allarga se intersezione aggiuntiva
                If yi_f(yi_f.GetUpperBound(0)) <= yc + 0.01 Then
                    ' Lower-half crossing (only the last returned y is tested, allowing 0.01 above
                    ' yc): the segment's points are appended after those already stored. E.g. with
                    ' nothing stored (iLast_Touch -1) and two points returned, they fill indices 0
                    ' and 1 and iLast_Touch becomes 1.
                    ImpostoPrevTouch_Xground = iLast_Touch + 1
                    iLast_Touch = iLast_Touch + 1 + xi_f.GetUpperBound(0)
                    ' ReDim Preserve keeps earlier entries and sizes the caller's arrays to
                    ' exactly the stored count; if nothing is ever found, the arrays come back as
                    ' passed in.
                    ReDim Preserve xi(iLast_Touch)
                    ReDim Preserve yi(iLast_Touch)
                    ReDim Preserve ang(iLast_Touch)
                    'Carica punti
                    For idx = ImpostoPrevTouch_Xground To iLast_Touch
                        Hfound = True
                        xi(idx) = xi_f(idx - ImpostoPrevTouch_Xground)
                        yi(idx) = yi_f(idx - ImpostoPrevTouch_Xground)
                        ang(idx) = ang_f(idx - ImpostoPrevTouch_Xground)
                    Next
                Else
                    ' Upper-half crossing: the same slots are appended, but each point is moved to
                    ' the circle's end on its side of xc at height yc. E.g. with xc 10 and rc 6, a
                    ' crossing at x 8 becomes (4, yc) and one at x 13 becomes (16, yc).
                    ImpostoPrevTouch_Xground = iLast_Touch + 1
                    iLast_Touch = iLast_Touch + 1 + xi_f.GetUpperBound(0)
                    ReDim Preserve xi(iLast_Touch)
                    ReDim Preserve yi(iLast_Touch)
                    ReDim Preserve ang(iLast_Touch)
                    'Carica punti
                    For idx = ImpostoPrevTouch_Xground To iLast_Touch
                        Hfound = True
                        'testo se crescente
                        If xi_f(idx - ImpostoPrevTouch_Xground) < xc Then
                            xi(idx) = xc - rc
                        Else
                            xi(idx) = xc + rc
                        End If
                        yi(idx) = yc
                        ang(idx) = ang_f(idx - ImpostoPrevTouch_Xground)
                    Next
                    '-----------------------------------------------------------------------
                End If

                ' Stop at two or more stored points; a segment that adds two points after one
                ' already stored leaves three.
                If iLast_Touch >= 1 Then
                    GoTo 98
                End If
            End If
        Next
        '-------------------------------------------------------------------
        'Se la radice del cerchio supera il punto iniziale della linea del terreno
        '-------------------------------------------------------------------
        If xc - rc < Xground(0) Then
            x01 = Xground(0) - 5 * rc
            y01 = Zground(0)
            x02 = Xground(0)
            y02 = Zground(0)
            'ricerca della intersezione cerchio linea
            If Circle_InterLine(x01, y01, x02, y02, xc, yc, rc, xi_e, yi_e, ang_e) = True Then
                'intersezione trovata
                If yi_e <= yc + 0.01 Then
                    iLast_Touch = iLast_Touch + 1
                    ReDim Preserve xi(iLast_Touch)
                    ReDim Preserve yi(iLast_Touch)
                    ReDim Preserve ang(iLast_Touch)
                    Hfound = True
                    xi(iLast_Touch) = xi_e
                    yi(iLast_Touch) = yi_e
                    ang(iLast_Touch) = ang_e
                    If iLast_Touch = 1 Then GoTo 98
                End If
            End If
        End If
        '----------------------------------
        If xc + rc > Xground(LastIdx) Then
            x01 = Xground(LastIdx) + 5 * rc
            y01 = Zground(LastIdx)
            x02 = Xground(LastIdx)
            y02 = Zground(LastIdx)
            'ricerca della intersezione cerchio linea
            If Circle_InterLine(x01, y01, x02, y02, xc, yc, rc, xi_e, yi_e, ang_e) = True Then
                'intersezione trovata
                If yi_e <= yc + 0.01 Then
                    iLast_Touch = iLast_Touch + 1
                    ReDim Preserve xi(iLast_Touch)
                    ReDim Preserve yi(iLast_Touch)
                    ReDim Preserve ang(iLast_Touch)
                    Hfound = True
                    xi(iLast_Touch) = xi_e
                    yi(iLast_Touch) = yi_e
                    ang(iLast_Touch) = ang_e
                End If
            End If
        End If
        '-----------------------------------------
98:     SurfaceCircleInterNew = Hfound
    End Function

#End Region


End Module

' Turns parsed voice commands into a gravity retaining wall or a new support (tieback, strut or
' raker, and dispatches floor slab and fixity) in one design section of a deep-excavation project.
' The Handle methods read the reason codes and numbers held in a MyVoiceCommandActionResult, fill
' defaults and pick a wall, then call the Add methods. The Add methods work out elevation and
' end-point geometry from the wall's driving side and the unit system. The AddNew methods append a
' Support to the section's Supports list, give it a unique tag and per-stage arrays, and set which
' stages it is active in. The WithForm variants can then open FRM_ModSupport on the newly appended
' support. Unit system 1 selects the defaults the code comments call feet; any other value selects
' the metre defaults.
Imports GeometryLibNet.GeometryLib
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DeepCalculator
Imports HelixPile.MOD_DeepSpeech
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_GeometrySystem
Imports HelixPile.MOD_RT_WALL
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_WallResults
Imports Newtonsoft.Json

Partial Module MOD_DeepCommandCenter
    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' Builds a gravity wall from a voice command: pairs reason codes with spoken numbers, maps
        ''' them to wall parameters and calls ADD_GenerateGravityWallOnLeftAtTopSurface. Nothing is
        ''' built unless at least one code that takes a number got one. MyN1 is not read.
        ''' </summary>
        Public Sub HandleAddGravityWall(ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN1 As Integer)
            Dim NumList As New List(Of MyVoiceCommandReasonValue)

            ' ii is a cursor into MyNumber and MaxNum is its last index. Numbers are consumed
            ' strictly in order and never reused.
            Dim MaxNum As Integer = MyVC.MyNumber.Count - 1
            Dim ii As Integer = -1

            Dim kk As Integer
            ' Codes 20, -54, -53, 152 and -56 each take the next unused number. For example, acts
            ' {20, -55, -53} with numbers {3, 4.5} give 20→3 and -53→4.5. Once the numbers run
            ' out, the remaining codes are dropped.
            For kk = 0 To MyVC.MyReasonActs.Count - 1
                Select Case MyVC.MyReasonActs(kk)
                    Case 20
                        If ii < MaxNum Then
                            ii = ii + 1
                            Dim valr As New MyVoiceCommandReasonValue
                            valr.MyChoice = MyVC.MyReasonActs(kk)
                            valr.val = MyVC.MyNumber(ii)
                            NumList.Add(valr)
                        End If

                    ' Codes -55 and 151 take no number, so the code after them gets the number
                    ' that would otherwise have been theirs.
                    Case -55

                    Case -54
                        If ii < MaxNum Then
                            ii = ii + 1
                            Dim valr As New MyVoiceCommandReasonValue
                            valr.MyChoice = MyVC.MyReasonActs(kk)
                            valr.val = MyVC.MyNumber(ii)
                            NumList.Add(valr)
                        End If

                    Case -53
                        If ii < MaxNum Then
                            ii = ii + 1
                            Dim valr As New MyVoiceCommandReasonValue
                            valr.MyChoice = MyVC.MyReasonActs(kk)
                            valr.val = MyVC.MyNumber(ii)
                            NumList.Add(valr)
                        End If

                    Case 151

                    Case 152
                        If ii < MaxNum Then
                            ii = ii + 1
                            Dim valr As New MyVoiceCommandReasonValue
                            valr.MyChoice = MyVC.MyReasonActs(kk)
                            valr.val = MyVC.MyNumber(ii)
                            NumList.Add(valr)
                        End If

                    Case -56
                        If ii < MaxNum Then
                            ii = ii + 1
                            Dim valr As New MyVoiceCommandReasonValue
                            valr.MyChoice = MyVC.MyReasonActs(kk)
                            valr.val = MyVC.MyNumber(ii)
                            NumList.Add(valr)
                        End If


                End Select
            Next


            ' A StageNumber of -1 makes the generator append a new stage. Index and position
            ' values of -1 fall through to the generator's own defaults, because it only takes
            ' them when they are positive or non-negative.
            Dim StageNumber As Integer = -1
            Dim WindexStart As Integer = -1
            Dim WindexEnd As Integer = -1
            Dim xNew As Double = -1
            Dim BaseWidth As Double = 1D
            Dim Handled As Boolean = False

            For Each MyNUM In NumList
                Select Case MyNUM.MyChoice
                    Case 20
                        Handled = True
                        StageNumber = CInt(MyNUM.val)
                    Case -53
                        Handled = True
                        BaseWidth = CDbl(MyNUM.val)
                    Case -54
                        Handled = True
                        WindexStart = CInt(MyNUM.val)

                    Case -55

                    Case 152
                        Handled = True
                        WindexEnd = CInt(MyNUM.val)

                    Case -56
                        Handled = True
                        xNew = CDbl(MyNUM.val)
                End Select
            Next

            ' The arguments are positional. StageNumber becomes the stage, BaseWidth becomes
            ' xClear, WindexEnd becomes GR_Index, WindexStart becomes hWallTop1 and xNew becomes
            ' hStickup1. Passing -1 for the base width keeps the unit default.
            If Handled = True Then
                ADD_GenerateGravityWallOnLeftAtTopSurface(StageNumber, DS(DSindex), BaseWidth, P3, WindexEnd, WindexStart, xNew, -1)
            End If
        End Sub

        ''' <summary>
        ''' Places a gravity RT wall left of the first wall at stage MyN1, then appends a stage that
        ''' raises the left ground surface to hStickup below the wall top. With GR_Index &lt; 0 a
        ''' new gravity section is made from the last RT section; otherwise an existing section is
        ''' reused. The insertion x comes from the first wall's X, xClear and the section's width
        ''' and toe offset Xs.
        ''' </summary>
        Public Shared Sub ADD_GenerateGravityWallOnLeftAtTopSurface(ByRef MyN1 As Integer, ByRef DS As DesignSection, ByRef xClear As Double, ByRef P3 As Project3D_Deep, Optional ByRef GR_Index As Integer = -1, Optional ByRef hWallTop1 As Double = -8.0, Optional ByRef hStickup1 As Double = -2.0, Optional baseWidth1 As Double = -1)
            Dim SN As Integer = MyN1
            ' A negative stage appends a new stage, and SN takes the stage count returned after
            ' the append.
            If MyN1 < 0 Then
                DS.AddStage(P3, "")
                SN = DS.GetNumberOfStages()
            End If

            Dim hWallTop As Double
            Dim hStickup As Double
            Dim baseWidth As Double
            Dim BaseThick As Double
            ' Unit system 1 uses an 8 high wall, 2 stickup, 6 wide base and 2 thick base. Other
            ' systems use 2.5, 0.5, 2.0 and 0.6.
            If DS.ProjectInfo.UnitSystem = 1 Then
                hWallTop = 8.0
                hStickup = 2.0 'feet of stickup of wall above ground
                baseWidth = 6.0
                BaseThick = 2.0

            Else
                hWallTop = 2.5
                hStickup = 0.5 ' meters of wall stickup above ground
                baseWidth = 2.0
                BaseThick = 0.6
            End If

            ' Only positive overrides replace the defaults, so the negative optional defaults (-8,
            ' -2, -1) leave the unit values in place.
            If hWallTop1 > 0 Then hWallTop = hWallTop1
            If hStickup1 > 0 Then hStickup = hStickup1
            If baseWidth1 > 0 Then baseWidth = baseWidth1

            Dim WindexSource As Integer
            ' At least one RT wall section must already exist, because the last one is the
            ' template and, when GR_Index is given, the upper bound for it.
            WindexSource = P3.RT_WallSections.Count - 1

            Dim xn As Double = DS.MyWall(0).X - xClear

            Dim RT_Out As RT_Wall
            Dim dx As Double = 0.0#

            ' A new section copies the last one and is then set up as a key-less gravity wall with
            ' no front or back slope, uniform thickness BaseThick and #5 reinforcement.
            If GR_Index < 0 Then
                Dim RT_sect As New RT_Wall
                Copy_RT_Wall(P3.RT_WallSections(WindexSource), RT_sect)

                RT_sect.Name = "RT wall " & (WindexSource + 1)
                RT_sect.Type = eRT_PileProperty.W1GravityWall
                RT_sect.GeneralType = eRTWALL_GenSectionType.eGravity
                RT_sect.UseKey = False
                RT_sect.H = hWallTop
                RT_sect.B = baseWidth
                RT_sect.Th = BaseThick
                RT_sect.Tt = BaseThick
                RT_sect.Ts = BaseThick
                RT_sect.UseBackSlope = False
                RT_sect.UseFrontSlope = False
                ' Xs is 75% of the base width less the thickness, rounded to 0.1. For example,
                ' 6×0.75−2 = 2.5, or in metric 2×0.75−0.6 = 0.9.
                RT_sect.Xs = Math.Round((RT_sect.B) * 0.75 - BaseThick, 1)

                RT_sect.SetAllReinforcement(Rebars(5), 1)


                P3.RT_WallSections.Add(RT_sect)
                WindexSource = P3.RT_WallSections.Count - 1
            Else
                ' An explicit index is clamped to the last existing section, so a too-large index
                ' picks the last one.
                WindexSource = Math.Min(GR_Index, WindexSource)
            End If


            RT_Out = P3.RT_WallSections(WindexSource)

            dx = 0.0
            ' The chosen section's H and B replace any override. hStickup is not replaced and
            ' still comes from the defaults or hStickup1.
            hWallTop = RT_Out.H
            baseWidth = RT_Out.B
            dx = RT_Out.Xs
            ' For example, wall X = 0, xClear = 1, B = 6 and Xs = 2.5 give xn = −1 − 6 + 2.5 =
            ' −4.5.
            xn = xn - baseWidth + dx

            ' The left surface elevation is read before the wall is inserted; it becomes the
            ' wall's base reference.
            Dim NewSurfaceLeft As Double = DS.Staging(0).S(SN).GetSurfaceELleft


            ' The configuration below is written to Staging(0), the first wall's staging entry.
            DS.InsertWallAtX(xn, SN, P3)

            DS.Staging(0).MyWall.HasBaseFooting = False

            Dim nn As Integer
            ' Only stage SN has the base wall active; every earlier stage is turned off so the
            ' wall exists from SN onward.
            For nn = 0 To SN - 1
                DS.Staging(0).S(nn).BaseWallIsActive = False
                DS.Staging(0).S(nn).Drive_PressureMethod = 0
            Next

            DS.Staging(0).S(SN).BaseWallIsActive = True
            DS.Staging(0).S(SN).Drive_PressureMethod = 0

            DS.Staging(0).MyWall.L = hWallTop
            DS.Staging(0).MyWall.UseRT_Wall = True
            DS.Staging(0).MyWall.MyRT_WallIndex = WindexSource

            ' The wall top sits hWallTop above the left surface captured before insertion.
            DS.Staging(0).MyWall.Top = NewSurfaceLeft + hWallTop
            ' The staging entry gets its own copy of the section; Set_RT_WallPath then builds the
            ' wall path from that copy and the wall settings.
            Copy_RT_Wall(RT_Out, DS.Staging(0).RT_Wal)

            Set_RT_WallPath(DS.Staging(0).RT_Wal, DS.Staging(0).MyWall, DS.ProjectInfo, P3)

            ' A further stage is appended to model the backfill behind the new wall.
            DS.AddStage(P3, "")
            SN = DS.GetNumberOfStages()
            ' For example, surface 10, H 8 and stickup 2 give a new left surface of 16, rounded to
            ' 3 decimals.
            NewSurfaceLeft = Math.Round(NewSurfaceLeft + hWallTop - hStickup, 3)
            SetSurfaceLevelLeft(DS, NewSurfaceLeft, SN, P3)

        End Sub

        ''' <summary>
        ''' Adds the support type reported by MyVC (0 tieback, 1 strut, 2 raker, 3 floor slab, 4
        ''' fixity). With no valid number the position defaults to just above the lower ground
        ''' surface. A SupportType of -1 does nothing.
        ''' </summary>
        Public Sub HandleSupportAdd(ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection,
                                  ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchForm As Boolean = True, Optional MyWallIndxBase As Integer = 0, Optional MyWallIndxEnd As Integer = -1)

            Dim SupportType As Integer = -1

            SupportType = MyVC.ReturnSupportType()


            If SupportType <> -1 Then
                Dim myVAL As Double

                Dim MyWindex As Integer = MyWallIndxBase

                ' The right reason forces wall index 1; otherwise MyWallIndxBase is used.
                If MyVC.MyReasonActs.Contains(CInt(eReasonType.right)) Then
                    MyWindex = 1
                End If

                MyWindex = Math.Min(MyWindex, DS(DSindex).GetNumberOfWalls)
                Dim Isdepth As Boolean = True

                ' When both depth and elevation reasons are present, elevation wins because it is
                ' checked last.
                If MyVC.MyReasonActs.Contains(eReasonType.depth) Then
                    Isdepth = True
                End If

                If MyVC.MyReasonActs.Contains(eReasonType.elevation) Then
                    Isdepth = False
                End If

                Dim MyWreturn As Double = 0#
                ' With no number, the later assignment replaces the mid-wall value. The result is
                ' the lower of the left surface's last point and the right surface's first point,
                ' plus 2.0 (unit 1) or 0.5, and it is treated as an elevation.
                If MyVC.HasValidNumber Then
                    myVAL = MyVC.ReturnFirstValidNumber
                Else

                    myVAL = DS(DSindex).MyWall(MyWindex).Top - DS(DSindex).MyWall(MyWindex).L / 2
                    MyWreturn = 2.0#
                    If DS(DSindex).ProjectInfo.UnitSystem > 1 Then
                        MyWreturn = 0.5#
                    End If

                    ' For example, left end Y 100 and right start Y 85 in unit 1 give 85 + 2 = 87.
                    myVAL = Math.Min(DS(DSindex).Staging(MyWindex).S(MyN).SurfaceL(DS(DSindex).Staging(MyWindex).S(MyN).SurfaceL.GetUpperBound(0)).Y,
                         DS(DSindex).Staging(MyWindex).S(MyN).SurfaceR(0).Y)

                    myVAL = myVAL + MyWreturn
                    Isdepth = False
                End If

                ' Only tiebacks receive MyWallIndxEnd; the other support types are built against
                ' MyWindex alone.
                Select Case SupportType
                    Case 0 'tieback
                        AddTieback(P3, DS(DSindex), DSindex, MyN, MyWindex, myVAL, Isdepth, LaunchForm:=LaunchForm, WindxEnd:=MyWallIndxEnd)
                    Case 1 'strut
                        AddStrut(P3, DS(DSindex), DSindex, MyN, MyWindex, myVAL, Isdepth, LaunchForm:=LaunchForm)

                    Case 2 'raker
                        AddRaker(P3, DS(DSindex), DSindex, MyN, MyWindex, myVAL, Isdepth, LaunchForm:=LaunchForm)

                    Case 3 'Floor SLAB
                        AddFloorSlab(P3, DS(DSindex), DSindex, MyN, MyWindex, myVAL, Isdepth, LaunchForm)

                    Case 4 'fixity

                        AddFixity(P3, DS(DSindex), DSindex, MyN, MyWindex, myVAL, Isdepth, LaunchForm)


                End Select
            End If

        End Sub
        ''' <summary>
        ''' Returns an elevation. With Isdepth it subtracts val from the active wall top at stage
        ''' MyN; for example, top 100 and depth 15 give 85. A result still above the wall's stored
        ''' Top is then recomputed as top minus val.
        ''' </summary>
        Private Function SetSupportElevation(ByRef val As Double, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyN As Integer, ByRef Isdepth As Boolean) As Double
            Dim YVAL As Double = val
            Dim Mywind = Math.Max(Windex, 0)
            ' The Staging lookup uses Windex as given, while the index passed on and the Top
            ' comparison use the value clamped at 0.
            Dim ElevationAtTopOfWall = DS.ReturnActiveWallTop(DS.Staging(Windex).MyWall, MyN, Mywind, True)

            If Isdepth = True Then
                'val is the distance is depth.. not elevation
                YVAL = ElevationAtTopOfWall - val
            End If
            If YVAL > DS.MyWall(Mywind).Top Then
                'val was elevation.. not depth
                YVAL = ElevationAtTopOfWall - val
            End If

            Return YVAL
        End Function
        ''' <summary>
        ''' Adds a tieback at the requested depth or elevation. It is anchored either on one wall,
        ''' angled 25° down, or horizontally between two walls when WindxEnd names a different wall.
        ''' </summary>
        Public Sub AddTieback(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection,
                              ByRef DS_Index As Integer, ByRef MyN As Integer, ByRef Windex As Integer,
                              ByRef val As Double, Optional IsDepth As Boolean = False, Optional LaunchForm As Boolean = False, Optional WindxEnd As Integer = -1)

            'gets the top of active wall at indicated stage
            Dim Y1 As Double = SetSupportElevation(val, DS, Windex, MyN, IsDepth)


            Dim Mywind = Math.Max(Windex, 0)
            Dim ANGLE As Double = 25 ' degrees below horizontal
            Const PI As Double = Math.PI
            Dim Orientation As Integer = DrivingSideBasic(DS, Windex, MyN)
            ' A positive driving side flips the angle to 155°, so the anchor runs toward +x
            ' instead of −x.
            If Orientation > 0 Then
                ANGLE = 180 - ANGLE
            End If

            ' The inclined length is 50 in unit 1, otherwise 18. DEltaX is two-thirds of it
            ' rounded to a whole number: 33 or 12.
            Dim WSlength As Double = 50
            If DS.ProjectInfo.UnitSystem > 1 Then
                WSlength = 18.0#
            End If
            Dim DEltaX As Double = Math.Round(WSlength * 2 / 3.0, 0)
            Dim X0Lock As Double
            Dim y0Lock As Double
            Dim X1Lock As Double
            Dim y1Lock As Double


            y0Lock = Y1
            ' Side −1 anchors at the first right-surface point of stage 0 and side 1 at the wall's
            ' X. Any other returned value leaves X0Lock at 0.
            If Orientation = -1 Then
                X0Lock = DS.Staging(Mywind).S(0).SurfaceR(0).X

            ElseIf Orientation = 1 Then
                X0Lock = DS.MyWall(Mywind).X
            End If


            ' Between walls, the tieback runs horizontally from the start wall's last left-surface
            ' point to the outer face of the end wall, and DEltaX is 0.
            If WindxEnd >= 0 And WindxEnd <> Mywind Then
                X0Lock = DS.Stages(Mywind).SurfaceL(DS.Stages(Mywind).SurfaceL.GetUpperBound(0)).X
                X1Lock = DS.MyWall(WindxEnd).X + DS.GetWallSection(WindxEnd, P3).GetSectionWidth
                y1Lock = y0Lock
                DEltaX = 0
            Else
                ' For example, at side −1 with length 50: X1 = X0 − 50·cos25° ≈ X0 − 45.32 and Y1
                ' ≈ Y0 − 21.13.
                X1Lock = X0Lock - WSlength * Math.Cos(ANGLE * PI / 180)
                y1Lock = y0Lock - WSlength * Math.Sin(ANGLE * PI / 180)
            End If


            ' The tieback is created with no heel-block link (-1).
            AddNewTiebackWithForm(P3, DS.Supports, X0Lock, y0Lock, X1Lock, y1Lock, DEltaX, P3.Tiebacks(0), DS_Index, Mywind, WindxEnd, MyN, -1, DS, DS_Index, LaunchForm)

        End Sub

        ''' <summary>
        ''' Creates the tieback and, when LaunchForm is set, opens FRM_ModSupport for it.
        ''' </summary>
        Public Sub AddNewTiebackWithForm(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support),
                             ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double,
                             ByVal MyT As Tieback,
                             ByVal nSectionCur As Integer, ByRef MyWallIndex As Integer, ByRef MyWallIndexEnd As Integer,
                             ByRef StageCur As Integer,
                             ByRef MyHeelBlockIndex As Integer,
                             ByRef DS As DesignSection, ByRef DS_index As Integer, Optional LaunchForm As Boolean = False)

            AddNewTieback(MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, nSectionCur, MyWallIndex, MyWallIndexEnd, StageCur, MyHeelBlockIndex, DS, P3)

            If LaunchForm = True Then
                ' The form takes the last index of DS.Supports, so it shows the new tieback only
                ' when MySPR is DS.Supports, as AddTieback passes.
                Dim frm As New FRM_ModSupport(DS.Supports.Count - 1, StageCur, DS_index, False)
            End If
        End Sub

        ''' <summary>
        ''' Appends a tieback (Type 0) running from (MyX1, MyY1) to (MyX2, MyY2). It is active at
        ''' StageCur and has a unique tag. Its angle and free and fixed lengths come from the two
        ''' points, and coordinates and lengths are rechecked afterwards.
        ''' </summary>
        Public Sub AddNewTieback(ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double,
                              ByVal nSectionCur As Integer, ByRef MyWallIndex As Integer, ByRef MyWallIndexEnd As Integer,
                              ByRef StageCur As Integer,
                             ByRef MyHeelBlockIndex As Integer,
                              ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)


            Dim i As Integer
            Dim iii As Integer
            Dim orientation As Double
            Dim Lz As Double


            Dim MyNS As Integer = DS.GetNumberOfStages

            ' The next tag is taken before the append, then made unique against the section's
            ' existing tags.
            DS.TagManager.SetNextTagSupport()
            MySPR.Add(New Support)
            iii = MySPR.Count - 1

            MySPR(iii).Tag = DS.TagManager.ReturnCurrentSupportTag
            DS.TagManager.AdjustSupportTagAndCounterIfNotUnique(DS, MySPR(iii).Tag)

            Call Redim_Support_Nstages(MySPR(iii), MyNS, MyWallIndex)

            ' The loop runs 0 to MyNS inclusive, so it relies on Redim_Support_Nstages sizing wL
            ' to at least MyNS+1 entries.
            For i = 0 To MyNS
                MySPR(iii).wL(i) = 0.6
            Next

            MySPR(iii).Z = MyY1
            MySPR(iii).X = MyX1
            MySPR(iii).Type = 0
            MySPR(iii).Index = 0

            ' For example, (0,0) to (−45.32,−21.13) gives atan(0.466) = 25°. An end at +45.32
            ' gives −25°+180° = 155°. A vertical line divides by zero, which gives ±Infinity and
            ' ±90°.
            orientation = Math.Atan((MyY1 - MyY2) / (MyX1 - MyX2)) * 180 / Math.PI

            If MyX2 > MyX1 Then orientation = orientation + 180.0

            ' A horizontal tieback gets exactly 180° when it runs toward +x and 0° otherwise. This
            ' also covers the 0/0 case of coincident points.
            If MyY1 = MyY2 Then
                If MyX1 < MyX2 Then
                    orientation = 180.0
                Else
                    orientation = 0.0
                End If
            End If

            MySPR(iii).Angle = Math.Round(orientation, 2)

            If DS.MyInfo.UnitSystem = 1 Then
                MySPR(iii).S = 10
            Else
                MySPR(iii).S = 3
            End If

            ' Lz is the straight-line length between the two points.
            Lz = (((MyX1 - MyX2) ^ 2 + (MyY1 - MyY2) ^ 2) ^ 0.5)

            MySPR(iii).Kx = 0
            MySPR(iii).Rfix = 50


            MySPR(iii).IsPermanent = False

            MySPR(iii).WallIndex = MyWallIndex     'assume the tieback doesn't pass around a corner

            MySPR(iii).WallIndexEnd = MyWallIndexEnd
            ' A single-wall tieback splits its length 60% free and 40% fixed; for example, Lz = 50
            ' gives 30 and 20.
            If MySPR(iii).WallIndexEnd < 0 Then
                MySPR(iii).Lfree = Math.Round(Lz * 0.6, 2)
                MySPR(iii).Lfix = Math.Round(Lz * 0.4, 2)

            ElseIf MyWallIndex <> MyWallIndexEnd Then 'support spans into another preceeding wall
                MySPR(iii).Lfix = 0.0

                MySPR(iii).Lfree = Math.Abs(MyX2 - MyX1)

            End If


            MySPR(iii).WaleBeamIndex = -1
            MySPR(iii).WaleBeamIndexEnd = -1
            ActivateSupportForStages(MySPR(iii), True, False, StageCur, MyNS, MyNS)     'first deactivate all support  stages, then activate current
            SetSupportEndFix(MySPR(iii), True, True, 0, MyNS, MyNS)


            ' The coordinate check covers only the new support, but the length check runs over
            ' every support in DS.Supports.
            Recheck_SupportCoord(MySPR(iii), DS.Staging(0).S, DS, P3)

            Recheck_SupportLengths(DS.Supports, DS.Staging(0).S, DS.ProjectInfo, DS, P3)

            UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)
            MySPR(iii).IsConnectedToHeelBlock = False
            MySPR(iii).HeelBlockConnectionIndex = -1

            ' The heel-block link and the zero Lfix are set after the rechecks and bitmap refresh,
            ' so those passes see the unlinked values.
            If MyHeelBlockIndex >= 0 Then
                MySPR(iii).IsConnectedToHeelBlock = True
                MySPR(iii).HeelBlockConnectionIndex = MyHeelBlockIndex  'index into array indexblock for current section
                MySPR(iii).Lfix = 0.0
            End If

        End Sub

        ''' <summary>
        ''' Adds a horizontal strut at the requested depth or elevation, starting from wall 0 or 1
        ''' depending on the driving side. When the section has a right wall, the strut is tied from
        ''' wall 0 to wall 1.
        ''' </summary>
        Public Sub AddStrut(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection,
                              ByRef DS_Index As Integer, ByRef MyN As Integer, ByRef Windex As Integer, ByRef val As Double, Optional IsDepth As Boolean = False, Optional LaunchForm As Boolean = False)

            'gets the top of active wall at indicated stage
            Dim YVAL As Double = SetSupportElevation(val, DS, Windex, MyN, IsDepth)

            Dim Mywind As Integer = Math.Max(Windex, 0)
            Dim Wall1 As Integer = -1
            Dim Orientation As Integer = DrivingSideBasic(DS, Windex, MyN)
            Dim X1 As Double
            Dim X2 As Double, y2 As Double
            Dim Dx As Double = 50
            If DS.ProjectInfo.UnitSystem > 1 Then Dx = 18.0#
            ' The default Lfix is two-thirds of 50 or 18, rounded: 33 or 12.
            Dim Lfix As Double = Math.Round(Dx * 2 / 3.0, 0)
            ' Only wall indices 0 and 1 set X1. Any other index, or a side other than ±1, leaves
            ' X1 at 0.
            Select Case Mywind
                Case 0
                    If Orientation = -1 Then
                        X1 = DS.Staging(0).S(0).SurfaceR(0).X
                    ElseIf Orientation = 1 Then
                        X1 = DS.Staging(0).MyWall.X
                    End If

                Case 1
                    If Orientation = -1 Then
                        X1 = DS.Staging(1).S(0).SurfaceR(0).X
                    ElseIf Orientation = 1 Then
                        X1 = DS.Staging(1).MyWall.X
                    End If
            End Select


            ' With a right wall the strut always runs from wall 0 to wall 1, and Lfix becomes the
            ' horizontal gap from X1 to the right wall.
            If DS.UseRightWall = True Then
                Mywind = 0
                Wall1 = 1
                Lfix = DS.Staging(1).MyWall.X - X1
            End If

            Dim Y1 As Double = YVAL

            AddNewStrutWithForm(P3, DS.Supports, X1, Y1, X2, y2, Lfix, P3.Struts(0), DS_Index, Mywind,
                           Wall1, MyN, DS, DS_Index, LaunchForm)
        End Sub

        ''' <summary>
        ''' Creates the strut and, when LaunchForm is set, opens FRM_ModSupport on the last support
        ''' in DS.Supports.
        ''' </summary>
        Public Sub AddNewStrutWithForm(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support),
                             ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double,
                             ByVal MyST As Strut,
                             ByVal nSectionCur As Integer, ByRef WallIndex As Integer, ByRef WallIndexEnd As Integer,
                             ByRef StageCur As Integer, ByRef DS As DesignSection, DS_Index As Integer, Optional LaunchForm As Boolean = False)

            AddNewStrut(P3, MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, MyST, nSectionCur, WallIndex, WallIndexEnd, StageCur, DS)

            If LaunchForm = True Then
                Dim frm As New FRM_ModSupport(DS.Supports.Count - 1, StageCur, DS_Index, False)
                ' After the form, the links across all design sections are re-examined.
                ExamineAllLinks(DS_Index, P3.DesignSections)
            End If
        End Sub

        ''' <summary>
        ''' Appends a strut (Type 1) with zero temperature load, BetaTemp 0.7, zero bond length and
        ''' free length |X1−X2|. When WallIndexEnd ≥ 0 it is rebuilt as a horizontal wall-to-wall
        ''' strut.
        ''' </summary>
        Public Sub AddNewStrut(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support),
                             ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double,
                             ByVal MyST As Strut,
                             ByVal nSectionCur As Integer, ByRef WallIndex As Integer, ByRef WallIndexEnd As Integer,
                             ByRef StageCur As Integer, ByRef DS As DesignSection)

            ' The stage count comes from P3.DesignSections(nSectionCur), so that entry must
            ' describe the same section as DS.
            Dim MyNS As Integer = P3.DesignSections(nSectionCur).GetNumberOfStages
            Dim i As Integer
            Dim dx As Double
            Dim iii As Integer
            Dim orientation As Double

            DS.TagManager.SetNextTagSupport()
            MySPR.Add(New Support)
            iii = MySPR.Count - 1
            MySPR(iii).Tag = DS.TagManager.ReturnCurrentSupportTag
            DS.TagManager.AdjustSupportTagAndCounterIfNotUnique(DS, MySPR(iii).Tag)

            Call Redim_Support_Nstages(MySPR(iii), MyNS, WallIndex)

            For i = 0 To MyNS
                MySPR(iii).wL(i) = 0.6
                MySPR(iii).ThermalE(i) = 0
                MySPR(iii).Temperature(i) = 0
            Next
            MySPR(iii).BetaTemp = 0.7
            MySPR(iii).Z = MyY1
            MySPR(iii).X = MyX1
            MySPR(iii).Type = 1
            MySPR(iii).Index = 0

            ' Struts are horizontal: 180° when the end lies toward +x, otherwise 0°.
            If MyX1 < MyX2 Then
                orientation = 180.0
            Else
                orientation = 0.0
            End If

            MySPR(iii).Angle = orientation

            If P3.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                MySPR(iii).S = 10
            Else
                MySPR(iii).S = 3
            End If

            dx = Math.Abs((MyX1 - MyX2))
            MySPR(iii).Lfree = Math.Round(dx, 2)
            MySPR(iii).Lfix = 0.0

            MySPR(iii).Kx = 0
            MySPR(iii).Rfix = 50

            MySPR(iii).IsPermanent = False
            MySPR(iii).WaleBeamIndex = -1
            MySPR(iii).WaleBeamIndexEnd = -1

            MySPR(iii).WallIndexEnd = WallIndexEnd


            ActivateSupportForStages(MySPR(iii), True, False, StageCur, MyNS, MyNS)     'first deactivate all support  stages, then activate current
            SetSupportEndFix(MySPR(iii), True, True, 0, MyNS, MyNS)
            ' The strut starts at the outer face of its start wall and ends at the end wall. For
            ' example, wall X 0 with width 2 and end wall X 40 give X 2 and Lfree 38.
            If MySPR(iii).WallIndexEnd >= 0 Then
                MySPR(iii).Angle = 180.0#
                MySPR(iii).X = P3.DesignSections(nSectionCur).MyWall(MySPR(iii).WallIndex).X +
                               P3.DesignSections(nSectionCur).GetWallSection(MySPR(iii).WallIndex, P3).GetSectionWidth

                MySPR(iii).Lfree = Math.Round(P3.DesignSections(nSectionCur).MyWall(MySPR(iii).WallIndexEnd).X - MySPR(iii).X, 3)
                ' The indices are swapped after X and Lfree are computed, so the lower index is
                ' stored as the start wall.
                If MySPR(iii).WallIndex > MySPR(iii).WallIndexEnd Then
                    SwapValues(MySPR(iii).WallIndexEnd, MySPR(iii).WallIndex)
                End If
            End If
            Call UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)

        End Sub

        ''' <summary>
        ''' Adds a raker at the requested depth or elevation. It is inclined at 150° (30° when the
        ''' driving side is positive) with length DEltaX, and it descends on the side opposite to
        ''' where a tieback would go.
        ''' </summary>
        Public Sub AddRaker(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection,
                              ByRef DS_Index As Integer, ByRef MyN As Integer, ByRef Windex As Integer, ByRef VAL As Double, Optional IsDepth As Boolean = False, Optional LaunchForm As Boolean = False)

            Dim Y1 = SetSupportElevation(VAL, DS, Windex, MyN, IsDepth)

            Dim Mywind As Integer = Math.Max(Windex, 0)
            Dim ANGLE As Double = 150 ' degrees below horizontal wrt global axes
            Const PI As Double = Math.PI
            Dim Orientation As Integer = DrivingSideBasic(DS, Windex, MyN)
            If Orientation > 0 Then
                ANGLE = 180 - ANGLE
            End If

            Dim WSlength As Double = 50
            If DS.ProjectInfo.UnitSystem > 1 Then
                WSlength = 18.0#
            End If
            ' DEltaX (33 or 12) is both the raker's length and the value passed as Lfix; WSlength
            ' only feeds it.
            Dim DEltaX As Double = Math.Round(WSlength * 2 / 3.0, 0)
            Dim X0Lock As Double
            Dim y0Lock As Double
            Dim X1Lock As Double
            Dim y1Lock As Double

            y0Lock = Y1
            ' The Select uses Windex as given, so a negative Windex or one above 1 leaves X0Lock
            ' at 0.
            Select Case Windex
                Case 0
                    If Orientation = -1 Then
                        X0Lock = DS.Staging(0).S(0).SurfaceR(0).X

                    ElseIf Orientation = 1 Then
                        X0Lock = DS.Staging(0).MyWall.X
                    End If

                Case 1
                    If Orientation = -1 Then
                        X0Lock = DS.Staging(1).S(0).SurfaceR(0).X

                    ElseIf Orientation = 1 Then
                        X0Lock = DS.Staging(1).MyWall.X
                    End If

            End Select

            ' For example, at side −1 with 33: X1 = X0 − 33·cos150° ≈ X0 + 28.58 and Y1 = Y0 −
            ' 33·sin150° = Y0 − 16.5.
            X1Lock = X0Lock - DEltaX * Math.Cos(ANGLE * PI / 180)
            y1Lock = y0Lock - DEltaX * Math.Sin(ANGLE * PI / 180)

            ' The first strut in the project is passed as the strut template, with no heel link
            ' (-1).
            AddNewRaker(P3, DS.Supports, X0Lock, y0Lock, X1Lock, y1Lock, DEltaX, P3.Struts(0), DS_Index, Mywind, MyN, DS, -1)

            ' Unlike AddNewRakerWithForm, this path does not call ExamineAllLinks after opening
            ' the form.
            If LaunchForm = True Then
                Dim frm As New FRM_ModSupport(DS.Supports.Count - 1, MyN, DS_Index, False)
            End If

        End Sub
        ''' <summary>
        ''' Creates a raker with an optional heel-block link. When LaunchForm is set, it opens
        ''' FRM_ModSupport on the last support in DS.Supports and then re-examines links across all
        ''' design sections.
        ''' </summary>
        Public Sub AddNewRakerWithForm(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support),
                             ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double,
                             ByVal MyT As Strut,
                            ByVal DS_Index As Integer,
                            ByVal MyWallIndex As Integer,
                             ByRef StageCur As Integer, ByRef DS As DesignSection,
                             Optional HeelIndex As Integer = -1, Optional LaunchForm As Boolean = False)

            AddNewRaker(P3, MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, MyT, DS_Index, MyWallIndex, StageCur, DS, HeelIndex)

            If LaunchForm = True Then
                Dim frm As New FRM_ModSupport(DS.Supports.Count - 1, StageCur, DS_Index, False)
                ExamineAllLinks(DS_Index, P3.DesignSections)
            End If
        End Sub

    End Class
End Module

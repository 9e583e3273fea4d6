Option Explicit On
Imports System.Math
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Surfaces3D
Imports MathNet.Numerics
Imports System.Linq
Imports HelixPile.SAA.CSA
Partial Module MOD_Wales3D
    Partial Public Class WaleSegment
        Public Function ArchingAnalysisWithSurfaces3D(ByRef MyN1 As Integer, ByRef SUR As Surface3D, ByRef SURexc As Surface3D, ByRef WS As WallSegment, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef Loffset As Double, Optional Istart1 As Integer = -1, Optional Iend2 As Integer = -1) As Double()
            'This sub needs review. I haven't added 3D functionality yet

            'Loffset should be the lenght of the the previous segments + the offset from current segment start (or previous segment end)
            'Istart1, iend2: Optine indexes to limit what part to perform arching factors

            Dim Leng As Double = WS.ReturnSegmentPlanLength(NN, NV)
            Dim E As Integer = MyWaler.x.GetUpperBound(0)
            Dim ITO = E
            If Iend2 > -1 Then
                E = Iend2 'its a limiting index for the part to be considered among the panels (Iend1)
            End If
            ' The result covers every waler point, not just K..K2. Points outside the requested
            ' range keep the Double default of 0, not the neutral 1.
            Dim MyRES(ITO) As Double
            Dim EP As Double, EX As Double, Hexc As Double
            Dim QUD1 As Double = 0
            Dim QUD2 As Double = 0

            Dim MyStart As NODE = WS.GetStartVertexDX(NN, NV)
            Dim MyEnd As NODE = WS.GetEndVertexDX(NN, NV)
            Dim K As Integer = 0
            Dim K2 As Integer = E
            If Istart1 > 0 Then K = Istart1
            ' DXstart is measured once, in plan, from the start vertex to waler point K. Each
            ' point's distance along the wall is then DXstart + l(i) - Loffset, so Loffset must
            ' use the same length units as l and Leng.
            Dim DXstart As Double = ((MyWaler.x(K) - MyStart.X) ^ 2 + (MyWaler.y(K) - MyStart.Y) ^ 2) ^ 0.5 'Xi-X1 distance<if wall is polygonal, these two run together. But xi-x1 could be larger than the current segment!!!!!!
            ' A factor of 1 means no arching reduction. Each pass below only reshapes points
            ' inside its own window, and the end pass runs last, so it wins where the two windows
            ' touch.
            For III = K To K2
                MyRES(III) = 1
            Next
            Select Case WS.ArchMode
                Case 1 'Function from statistics
                    'Arch on start
                    If WS.ConsiderArchOnStart Then
                        Dim ELS = SUR.GetElevationAtXY(MyStart.X, MyStart.Y, MyN1)
                        EX = SURexc.GetElevationAtXY(MyStart.X, MyStart.Y, MyN1)
                        Hexc = Abs(ELS - EX)
                        ' Arch length a = max((0.35 - 0.06*H/L)*H, 0), with H taken as an absolute
                        ' height so the surface order does not matter. Example: H=6, L=20 gives
                        ' (0.35-0.018)*6 = 1.992. It becomes 0 once H/L reaches about 5.83, which
                        ' turns that side off.
                        QUD1 = Math.Max((0.35 - 0.06 * Hexc / Leng) * Hexc, 0)

                    End If
                    If WS.ConsiderArchOnEnd Then
                        Dim ELE = SUR.GetElevationAtXY(MyEnd.X, MyEnd.Y, MyN1)
                        EX = SURexc.GetElevationAtXY(MyEnd.X, MyEnd.Y, MyN1)
                        Hexc = Abs(ELE - EX)
                        QUD2 = Math.Max((0.35 - 0.06 * Hexc / Leng) * Hexc, 0)
                    End If
                    ' When both arch lengths fit inside the segment, the start and end ramps
                    ' cannot overlap. Otherwise each side is cropped at midspan.
                    If QUD1 + QUD2 <= Leng Then
                        'No problem
                        If WS.ConsiderArchOnStart And QUD1 > 0 Then
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist <= QUD1 Then
                                    ' Linear ramp from 0 at the start vertex to 1 at distance
                                    ' QUD1. Example: QUD1=2 and distance 0.5 give 0.25. Negative
                                    ' distances clamp to 0.
                                    MyRES(III) = Math.Max(MyDist / QUD1, 0)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And QUD2 > 0 Then
                            'Have to convert global coordinates to local wall coordinates
                            '
                            'Note, here I coul have one or two observers (or none). If two, the first quad and the second could
                            'overlap. Inverted trapezoid can be used from 14.
                            '
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist >= Leng - QUD2 Then
                                    ' Mirror ramp, from 1 at Leng-QUD2 down to 0 at the end
                                    ' vertex.
                                    MyRES(III) = Math.Max((Leng - MyDist) / QUD2, 0)
                                End If
                            Next
                        End If
                    Else
                        'Problem: Observer completely overlap.
                        'Possible solution is to take the actions limited to leng*0.5


                        'Arch on start
                        If WS.ConsiderArchOnStart And QUD1 > 0 Then

                            'Seek for intersection between the autcad elevation global coordinates
                            'and the local coordinates (distances) of the axis
                            For III = K To K2
                                Dim LimL As Double = Math.Min(Leng * 0.5, QUD1)
                                Dim LimR As Double = Math.Max(Leng * 0.5, QUD1)
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                ' Only points before LimL = min(Leng/2, QUD1) change. The distance
                                ' is shifted by QUD1-LimL so the cropped ramp still reaches 1 at
                                ' LimL. Example: Leng=10, QUD1=8 gives LimL=5, and the factor runs
                                ' from 3/8 at the start to 1 at 5.
                                If MyDist < LimL Then
                                    'crop arch3D             |--------------------|
                                    '
                                    'Note, here I coul have one or two observers (or none). If two, the first quad and the second could
                                    'overlap. Inverted trapezoid can be used from 14.
                                    '
                                    MyDist += QUD1 - LimL
                                    MyRES(III) = Math.Min(Math.Max(MyDist / QUD1, 0), 1)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And QUD2 > 0 Then

                            Dim LimL As Double = Math.Max(Leng * 0.5, Leng - QUD2)
                            'Seek for intersection between the autcad elevation global coordinates
                            'and the local coordinates (distances) of the axis
                            Dim LimR As Double = Math.Min(Leng * 0.5, Leng - QUD2)
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                ' The cropped end ramp is 1 at LimL and falls to
                                ' (LimL+QUD2-Leng)/QUD2 at the end vertex. Example: Leng=10,
                                ' QUD2=8 gives 3/8 at the end, matching the start side.
                                If MyDist > LimL Then
                                    'crop arch3D             |--------------------|
                                    '
                                    'Note, here I coul have one or two observers (or none). If two, the first quad and the second could
                                    'overlap. Inverted trapezoid can be used from 14.
                                    '
                                    MyRES(III) = Math.Min(Math.Max((LimL + QUD2 - MyDist) / QUD2, 0), 1)
                                End If
                            Next
                        End If
                    End If
                ' Mode 2 places the arching at midspan. The factor dips to 0 at Leng/2 and climbs
                ' back to 1 over QUD1 to the left and QUD2 to the right.
                Case 2 'Arching with uniform load at middle
                    'Arch on start
                    If WS.ConsiderArchOnStart Then
                        Dim ELS = SUR.GetElevationAtXY(MyStart.X, MyStart.Y, MyN1)
                        EX = SURexc.GetElevationAtXY(MyStart.X, MyStart.Y, MyN1)
                        Hexc = Abs(ELS - EX)
                        QUD1 = Math.Max((0.35 - 0.06 * Hexc / Leng) * Hexc, 0)
                    End If
                    If WS.ConsiderArchOnEnd Then
                        Dim ELE = SUR.GetElevationAtXY(MyEnd.X, MyEnd.Y, MyN1)
                        EX = SURexc.GetElevationAtXY(MyEnd.X, MyEnd.Y, MyN1)
                        Hexc = Abs(ELE - EX)
                        QUD2 = Math.Max((0.35 - 0.06 * Hexc / Leng) * Hexc, 0)
                    End If
                    If QUD1 + QUD2 <= Leng Then
                        'Compute three arch quads
                        If WS.ConsiderArchOnStart And QUD1 > 0 Then
                            'Have to convert global coordinates to local wall coordinates
                            'ARCH quad 1
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist > 0.5 * Leng - QUD1 And MyDist <= 0.5 * Leng Then
                                    ' Example: Leng=20, QUD1=2. Distance 9 gives (10-9)/2 = 0.5,
                                    ' and distance 10 gives 0.
                                    MyRES(III) = Math.Max((0.5 * Leng - MyDist) / QUD1, 0)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And QUD2 > 0 Then
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist >= 0.5 * Leng And MyDist < 0.5 * Leng + QUD2 Then
                                    ' This reduces to (distance - Leng/2)/QUD2, so exactly at
                                    ' midspan both quads give 0.
                                    MyRES(III) = Math.Max(1 - (0.5 * Leng + QUD2 - MyDist) / QUD2, 0)
                                End If
                            Next
                        End If

                    Else
                        'Problem: Observer completely overlap.
                        'Possible solution is to take the actions limited to leng*0.5

                        'Note, here I coul have one or two observers (or none). If two, the first quad and the second could
                        'overlap. Inverted trapezoid can be used from 14.
                        'ARCH quad1 
                        If WS.ConsiderArchOnStart And QUD1 > 0 Then
                            For III = K To K2
                                Dim LimL As Double = Math.Min(Leng * 0.5, QUD1)
                                ' Here the shift QUD1-LimL is applied before the window test, so
                                ' the window is checked against the shifted distance.
                                Dim MyDist As Double = DXstart + MyWaler.l(III) + QUD1 - LimL - Loffset
                                If MyDist > 0.5 * Leng - QUD1 And MyDist <= 0.5 * Leng Then
                                    MyRES(III) = Math.Min(Math.Max(1 - MyDist / QUD1, 0), 1)
                                End If
                            Next
                        End If

                        'ARCH quad2
                        If WS.ConsiderArchOnEnd And QUD2 > 0 Then

                            Dim LimL As Double = Math.Max(Leng * 0.5, Leng - QUD2)
                            'Seek for intersection between the autcad elevation global coordinates
                            'and the local coordinates (distances) of the axis
                            Dim LimR As Double = Math.Min(Leng * 0.5, Leng - QUD2)
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist >= 0.5 * Leng And MyDist < 0.5 * Leng + QUD2 Then
                                    MyRES(III) = Math.Min(Math.Max(1 - (LimL + QUD2 - MyDist) / QUD2, 0), 1)
                                End If
                            Next
                        End If
                    End If


                ' Mode 4 uses a user arch length a = H*ArchUser_aByH. Instead of 0, the factor at
                ' midspan is ArchPercentAtCenter/100.
                Case 4

                    'Define function through user inputs:
                    '1- Arch percent as center
                    '2- Arch percent at corners (<40%)

                    If WS.ConsiderArchOnStart Then
                        Dim ELS = SUR.GetElevationAtXY(MyStart.X, MyStart.Y, MyN1)
                        EX = SURexc.GetElevationAtXY(MyStart.X, MyStart.Y, MyN1)
                        Hexc = Abs(ELS - EX)
                        QUD1 = Math.Max(Hexc * WS.ArchUser_aByH, 0)
                    End If
                    If WS.ConsiderArchOnEnd Then
                        Dim ELE = SUR.GetElevationAtXY(MyEnd.X, MyEnd.Y, MyN1)
                        EX = SURexc.GetElevationAtXY(MyEnd.X, MyEnd.Y, MyN1)
                        Hexc = Abs(ELE - EX)
                        QUD2 = Math.Max(Hexc * WS.ArchUser_aByH, 0)
                    End If
                    Dim ArchAtMid = WS.ArchPercentAtCenter / 100
                    Dim ArchAran = 1 - ArchAtMid
                    If QUD1 + QUD2 <= Leng Then
                        'Compute three arch quads
                        If WS.ConsiderArchOnStart And QUD1 > 0 Then
                            'Have to convert global coordinates to local wall coordinates
                            'ARCH quad 1
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist > 0.5 * Leng - QUD1 And MyDist <= 0.5 * Leng Then
                                    ' Example: 40 % at centre (ArchAran=0.6), Leng=20, QUD1=4.
                                    ' Distance 8 gives 1-0.6*(8-6)/4 = 0.7, and distance 10 gives
                                    ' 0.4.
                                    MyRES(III) = Math.Min(Math.Max(1 - ArchAran * (MyDist - (0.5 * Leng - QUD1)) / QUD1, 0), 1)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And QUD2 > 0 Then
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist >= 0.5 * Leng And MyDist < 0.5 * Leng + QUD2 Then
                                    ' Rises from ArchAtMid at midspan to 1 at Leng/2+QUD2. It is
                                    ' clamped only at 0, unlike the start quad, which also caps at
                                    ' 1.
                                    MyRES(III) = Math.Max(ArchAtMid + (ArchAran * (MyDist - (0.5 * Leng))) / QUD2, 0)
                                End If
                            Next
                        End If

                    Else
                        'Problem: Observer completely overlap.
                        'Possible solution is to take the actions limited to leng*0.5

                        'Note, here I coul have one or two observers (or none). If two, the first quad and the second could
                        'overlap. Inverted trapezoid can be used from 14.
                        'ARCH quad1 
                        If WS.ConsiderArchOnStart And QUD1 > 0 Then
                            For III = K To K2
                                Dim LimL As Double = Math.Min(Leng * 0.5, QUD1)
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist > 0.5 * Leng - QUD1 And MyDist <= 0.5 * Leng Then
                                    MyRES(III) = Math.Min(Math.Max(1 - ArchAran * (MyDist / QUD1), 0), 1)
                                End If
                            Next
                        End If

                        'ARCH quad2
                        If WS.ConsiderArchOnEnd And QUD2 > 0 Then

                            Dim LimL As Double = Math.Max(Leng * 0.5, Leng - QUD2)
                            Dim LimRR = Math.Min(Leng, 0.5 * Leng + QUD2)
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist >= 0.5 * Leng And MyDist < 0.5 * Leng + QUD2 Then
                                    MyRES(III) = Math.Min(Math.Max(1 - ArchAran * (LimRR - MyDist) / QUD2, 0), 1)
                                End If
                            Next
                        End If
                    End If


                ' Mode 3 ramps start at ArchPercentAtCorner/100 at the vertex and reach 1 at the
                ' arch length. Case order in the Select does not matter, and any ArchMode other
                ' than 1 to 4 leaves every factor at 1.
                Case 3

                    'Define function through user inputs:
                    '1- Arch percent as center
                    '2- Arch percent at corners (<40%)

                    If WS.ConsiderArchOnStart Then
                        Dim ELS = SUR.GetElevationAtXY(MyStart.X, MyStart.Y, MyN1)
                        EX = SURexc.GetElevationAtXY(MyStart.X, MyStart.Y, MyN1)
                        Hexc = Abs(ELS - EX)
                        QUD1 = Math.Max(Hexc * WS.ArchUser_aByH, 0)
                    End If
                    If WS.ConsiderArchOnEnd Then
                        Dim ELE = SUR.GetElevationAtXY(MyEnd.X, MyEnd.Y, MyN1)
                        EX = SURexc.GetElevationAtXY(MyEnd.X, MyEnd.Y, MyN1)
                        Hexc = Abs(ELE - EX)
                        QUD2 = Math.Max(Hexc * WS.ArchUser_aByH, 0)
                    End If
                    Dim ArchAtcor = WS.ArchPercentAtCorner / 100
                    Dim ArchAran = 1 - ArchAtcor
                    If QUD1 + QUD2 <= Leng Then
                        'No problem
                        If WS.ConsiderArchOnStart And QUD1 > 0 Then
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist <= QUD1 Then
                                    ' Example: 30 % at the corner and QUD1=2. Distance 1 gives
                                    ' 0.3+0.7*0.5 = 0.65.
                                    MyRES(III) = Math.Max(ArchAtcor + ArchAran * (MyDist / QUD1), 0)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And QUD2 > 0 Then
                            'Have to convert global coordinates to local wall coordinates
                            '
                            'Note, here I coul have one or two observers (or none). If two, the first quad and the second could
                            'overlap. Inverted trapezoid can be used from 14.
                            '
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist >= Leng - QUD2 Then
                                    MyRES(III) = Math.Max(ArchAtcor + ArchAran * (Leng - MyDist) / QUD2, 0)
                                End If
                            Next
                        End If
                    Else
                        'Problem: Observer completely overlap.
                        'Possible solution is to take the actions limited to leng*0.5


                        'Arch on start
                        If WS.ConsiderArchOnStart And QUD1 > 0 Then

                            'Seek for intersection between the autcad elevation global coordinates
                            'and the local coordinates (distances) of the axis
                            For III = K To K2
                                Dim LimL As Double = Math.Min(Leng * 0.5, QUD1)
                                Dim LimR As Double = Math.Max(Leng * 0.5, QUD1)
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist < LimL Then
                                    'crop arch3D             |--------------------|
                                    '
                                    'Note, here I coul have one or two observers (or none). If two, the first quad and the second could
                                    'overlap. Inverted trapezoid can be used from 14.
                                    '
                                    MyDist += QUD1 - LimL
                                    ' Same midspan crop as mode 1, lifted so the ramp starts from
                                    ' the corner value.
                                    MyRES(III) = Math.Min(Math.Max(ArchAtcor + ArchAran * MyDist / QUD1, 0), 1)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And QUD2 > 0 Then

                            Dim LimL As Double = Math.Max(Leng * 0.5, Leng - QUD2)
                            'Seek for intersection between the autcad elevation global coordinates
                            'and the local coordinates (distances) of the axis
                            Dim LimR As Double = Math.Min(Leng * 0.5, Leng - QUD2)
                            For III = K To K2
                                Dim MyDist As Double = DXstart + MyWaler.l(III) - Loffset
                                If MyDist > LimL Then
                                    'crop arch3D             |--------------------|
                                    '
                                    'Note, here I coul have one or two observers (or none). If two, the first quad and the second could
                                    'overlap. Inverted trapezoid can be used from 14.
                                    '
                                    MyRES(III) = Math.Min(ArchAtcor + ArchAran * Math.Max(((LimL + QUD2 - MyDist) / QUD2), 0), 1)
                                End If
                            Next
                        End If
                    End If
            End Select
            Return MyRES
        End Function

        ''' <summary>
        ''' Returns weight per unit length times the net segment length. What WL_Index points to
        ''' depends on WalerSectionType, and a type with no case here gives 0.
        ''' </summary>
        Public Function TotalWeight(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter),
                               ByRef WLS As List(Of WaleSection), ByRef Timber() As StructuralMaterial,
                               ByRef HydraulicWalers As List(Of HydraulicWale), ByRef TimberWalerSections As List(Of TimberSection), ByRef MyI As ProjectInformation, ByRef WLSG As List(Of WaleSegment)) As Double
            'Compute the total weight of the waler segment (weight per length)*length
            Dim L = ReturnLength(NN, NV, WP, WLSG, True) 'Use net here as gross is counted from master wall segment

            Dim result As Double
            Select Case WalerSectionType
                Case 1
                    result = HydraulicWalers(WL_Index).MainSection.W
                Case 0
                    If WLS(WL_Index).Type = 0 Then
                        result = WLS(WL_Index).BM.W
                        ' Example: 3 beams of W=0.5 give 1.5 per length, so 15 over L=10.
                        If WLS(WL_Index).UseMultipleBeams Then result = result * WLS(WL_Index).nBeams
                    Else
                        result = WLS(WL_Index).SL.W
                    End If
                Case 2
                    'Timber section
                    result = TimberWalerSections(WL_Index).GetWeight(Timber, MyI)
            End Select

            Return result * L
        End Function
        Public Sub MoveElevation(ByRef NewElev As Double)
            Me.Z = NewElev
        End Sub
        ''' <summary>
        ''' Only segments whose Z passes the 0.5 tolerance test against the lowest level TheLOW are
        ''' moved. The others keep their elevation.
        ''' </summary>
        Public Shared Sub MoveElevation(ByRef STR As List(Of WaleSegment), ByRef NewElev As Double, ByRef MyN As Integer, ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep)
            'Just move all active walers
            Dim TheLOW = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
            For I = 0 To STR.Count - 1
                ' A segment that throws, for example one with no IsActive array, is skipped
                ' silently and the rest are still processed.
                Try
                    Dim Indr As Integer = Math.Min(MyN, STR(I).IsActive.GetUpperBound(0)) 'sometimes we can have less phases
                    If (Not STR(I).UserActive OrElse STR(I).IsActive(Indr)) AndAlso VAL_IsWithinTolerance(STR(I).Z, TheLOW, 0.5) Then
                        STR(I).MoveElevation(NewElev)
                    End If

                Catch ex As Exception

                End Try
            Next
        End Sub
        Public Function OptimizeFromAvailableSectionList(ByRef MySTRS As List(Of WaleSection), ByRef MyIndex As Integer,
                                                ByRef DS() As DesignSection, ByRef OptAutoSelect As Boolean, ByRef P3 As Project3D_Deep, Optional ratMaxToLimit As Double = 1) As Integer
            'Procedure to optimize beam sections for walers reading from the already available section list
            '
            'Notes:
            '
            'Call this sub after completing or updating forces, moments, midspan fields, etc (updated results)
            'The structure has to have at least the strenght check part of all capacity checks (flexural and buckling for now)
            '
            '

            'Start by lightest possible section
            Dim np = MySTRS.Count - 1

            Dim StressCheckArray(np) As Double 'The array to store stress check values
            Dim BeamWeights(np) As Double
            Dim MinWeight As Double = 1.0E+30
            Dim PassedStressCheck(np) As Boolean
            Dim ResIndex As Integer = -1
            'Store the slab thickness before optimization loop
            Dim Wind As Integer = WL_Index

            Dim II = P3.WallPerimeters(WP_Index).DS_Index
            ' DS_Index is clamped into the DS bounds so an out-of-range perimeter index still
            ' selects a design section.
            If II > DS.GetUpperBound(0) Then II = DS.GetUpperBound(0)
            If II < 0 Then II = 0

            'FIRST LOOP: Examine which sections perform stresss check
            For I = 0 To np 'Go from the smaller to bigger potential section
                'Store and define beam weights
                BeamWeights(I) = MySTRS(I).BM.W
                If MySTRS(I).UseMultipleBeams Then BeamWeights(I) *= MySTRS(I).nBeams

                ' WL_Index is switched to each candidate so the checks below run on that section.
                ' The loop leaves it on the last candidate, which is why it is restored or
                ' rechecked after the loop.
                WL_Index = I
                ' Cleared per candidate so one section's ratios are not carried into the next.
                MyWaler.StressCheckMax = 0
                MyWaler.StressCheckMaxV = 0
                ResetWalerBeamStressChecks(MyWaler.RES, MyWaler.l.GetUpperBound(0))

                PerformCapacityChecks(MyIndex, DS(II), P3, True, Nothing)

                StressCheckArray(I) = Max(MyWaler.StressCheckMax, MyWaler.StressCheckMaxV)
                ' A section passes when its governing ratio is at most ratMaxToLimit. Among
                ' passing sections only a strictly lighter one replaces the current choice, so on
                ' equal weights the lowest index wins.
                If StressCheckArray(I) <= ratMaxToLimit Then
                    'Accepted
                    PassedStressCheck(I) = True
                    'Compute weight for this iteration
                    If BeamWeights(I) < MinWeight Then
                        'update to least weight
                        ResIndex = I
                        MinWeight = BeamWeights(I)
                    End If

                End If
            Next


            If OptAutoSelect = False Then
                'Here the user will select the slab to use among those allowed by their current stress check and the index comming from input.
                'Select the sections where the capacity check passed
                'Take the stress check value as weight
                Dim CNT As Integer = -1
                Dim INDEXES() As Integer
                Dim VALS() As Double
                Dim NAMES() As String
                For I = 0 To np
                    ' The manual list uses a fixed limit of 1, not ratMaxToLimit, and leaves out
                    ' sections whose ratio is exactly 0.
                    If StressCheckArray(I) <= 1 And StressCheckArray(I) > 0 Then
                        'Legit results. Capture info
                        CNT += 1
                        ReDim Preserve INDEXES(CNT), VALS(CNT), NAMES(CNT)
                        INDEXES(CNT) = I
                        VALS(CNT) = BeamWeights(I)
                        NAMES(CNT) = MySTRS(I).Name & ", Stress check= " & Math.Round(StressCheckArray(I), 3)

                    End If
                Next
                ' If nothing qualifies here, ResIndex keeps the automatic choice from the first
                ' loop.
                If CNT >= 0 Then
                    'Sort results
                    Dim IOPT As Integer = 10
                    Dim NEW_IO() As String
                    Call SortListRedesignList(VALS, INDEXES, NAMES, IOPT, P3.GeneralInfo, NEW_IO, True)

                    'SELECT RESULT

                    Dim Msg = "Select section from existing walers for 3D waler: " & Me.Name
                    Dim FRM2 As New FRM_OptimizeSlabsSelect(INDEXES, VALS, NEW_IO, MyIndex, Msg)

                    ' MyVAL indexes the arrays as left after SortListRedesignList, and INDEXES
                    ' maps the pick back to a MySTRS position.
                    ResIndex = If(FRM2.MyVAL >= 0, INDEXES(FRM2.MyVAL), -1)

                End If
            End If

            ' Rerunning the checks on the chosen section makes MyWaler hold its results instead of
            ' those of the last candidate tried.
            If ResIndex >= 0 Then
                WL_Index = ResIndex
                MyWaler.StressCheckMax = 0
                MyWaler.StressCheckMaxV = 0
                ResetWalerBeamStressChecks(MyWaler.RES, MyWaler.l.GetUpperBound(0))
                PerformCapacityChecks(MyIndex, DS(II), P3, True, Nothing)

            Else
                ' When no section passed, the pre-optimization index is restored and -1 is
                ' returned.
                WL_Index = Wind
            End If

            'Return the direct index for the section list
            Return ResIndex
        End Function
        ''' <summary>
        ''' Returns the first segment whose Tag matches, or Nothing. VB string equality treats
        ''' Nothing and "" as equal, so an empty ValTag also matches untagged segments.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of WaleSegment), ByRef ValTag As String) As WaleSegment
            For Each WS In ST3
                If WS.Tag = ValTag Then Return WS
            Next
            Return Nothing
        End Function
        Public Shared Function ReturnIndexFromTag(ByRef ST3 As List(Of WaleSegment), ByRef ValTag As String) As Integer
            Dim CNT As Integer = -1
            For Each WS In ST3
                CNT += 1
                If WS.Tag = ValTag Then Return CNT
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Returns the first index from iWSTART1 onward that matches. A negative WallPerIndex
        ''' disables both the perimeter and the segment filter, and WallSegIndex only applies with a
        ''' perimeter. Elevation is compared exactly here, not rounded as in the list functions.
        ''' </summary>
        Public Shared Function ReturnIndexFromMatchingCriteria(ByRef ST3 As List(Of WaleSegment), ByRef WallPerIndex As Integer, ByRef WallSegIndex As Integer, ByRef iWSTART1 As Integer, OptUseElevation As Boolean, ByRef ElevToMatch As Double) As Integer
            If ST3 Is Nothing Then Return -1
            If ST3.Count = 0 Then Return -1
            Dim N0 As Integer = Math.Max(iWSTART1, 0)
            If N0 > ST3.Count - 1 Then Return -1
            For I = N0 To ST3.Count - 1
                Dim isOk As Boolean = True
                If isOk AndAlso WallPerIndex >= 0 Then
                    If ST3(I).WP_Index <> WallPerIndex Then
                        isOk = False
                    ElseIf WallSegIndex >= 0 Then
                        If ST3(I).WS_Index <> WallSegIndex Then isOk = False
                    End If
                End If
                If OptUseElevation Then
                    If ST3(I).Z <> ElevToMatch Then isOk = False
                End If
                If isOk Then Return I
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Returns Nothing for a null or empty input, but an empty list when nothing matches or
        ''' WallPerIndex is negative, so callers must handle both.
        ''' </summary>
        Public Shared Function ReturnListOnWallPerimeter(ByRef WallPerIndex As Integer, ByRef ST3 As List(Of WaleSegment)) As List(Of WaleSegment)
            If ST3 Is Nothing Then Return Nothing
            If ST3.Count = 0 Then Return Nothing
            Dim RES As New List(Of WaleSegment)
            For I = 0 To ST3.Count - 1
                If WallPerIndex >= 0 Then
                    If ST3(I).WP_Index = WallPerIndex Then RES.Add(ST3(I))
                End If
            Next
            Return RES
        End Function
        Public Shared Function ReturnListOnWallPerimeter(ByRef WallPerIndex As Integer, ByRef ST3 As List(Of WaleSegment), ByRef EL As Double) As List(Of WaleSegment)
            If ST3 Is Nothing Then Return Nothing
            If ST3.Count = 0 Then Return Nothing
            Dim RES As New List(Of WaleSegment)
            For I = 0 To ST3.Count - 1
                If WallPerIndex >= 0 Then
                    If ST3(I).WP_Index = WallPerIndex Then
                        ' Both elevations are rounded to 3 decimals first. So 1.2344 and 1.2346
                        ' (1.234 vs 1.235) do not match, even though they are only 0.0002 apart.
                        If Math.Round(EL, 3) = Math.Round(ST3(I).Z, 3) Then
                            RES.Add(ST3(I))
                        End If
                    End If
                End If
            Next
            Return RES
        End Function
        ''' <summary>
        ''' Same filter as the list overload, but returns positions in ST3.
        ''' </summary>
        Public Shared Function ReturnIndexListOnWallPerimeter(ByRef WallPerIndex As Integer, ByRef ST3 As List(Of WaleSegment), ByRef EL As Double) As List(Of Integer)
            If ST3 Is Nothing Then Return Nothing
            If ST3.Count = 0 Then Return Nothing
            Dim RES As New List(Of Integer)
            For I = 0 To ST3.Count - 1
                If WallPerIndex >= 0 Then
                    If ST3(I).WP_Index = WallPerIndex Then
                        If Math.Round(EL, 3) = Math.Round(ST3(I).Z, 3) Then
                            RES.Add(I)
                        End If
                    End If
                End If
            Next
            Return RES
        End Function
        ''' <summary>
        ''' With UserActive off a segment is active in every phase. Otherwise a phase past the end
        ''' of IsActive uses the last entry.
        ''' </summary>
        Public Function ReturnIsActive(ByRef MyN As Integer) As Boolean
            If UserActive Then
                'depends on phase
                Dim MP As Integer = Math.Min(MyN, IsActive.GetUpperBound(0))
                If IsActive(MP) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End Function

        Public Sub SetFEMProperties(ByRef P3 As Project3D_Deep, ByRef A As Double, ByRef Ixx As Double, ByRef Iyy As Double, ByRef E As Double, ByRef G As Double, ByRef J As Double, ByRef W As Double, ByRef THETAmemberDEG As Double, ByRef v As Double)
            'This sub is used to set FEM input properties

            'Fix angle
            THETAmemberDEG = 90
            Select Case WalerSectionType
                Case 0
                    'This is a steel section
                    'knowing the steel index, we can obtain poisson's ratio
                    Select Case P3.WaleSections(WL_Index).Type
                        Case 0
                            'Beam
                            A = P3.WaleSections(WL_Index).BM.A
                            E = P3.Steel(P3.WaleSections(WL_Index).SteelMatIndex).E
                            ' W uses the unconverted A with its own ConvDX^2 factor, before A
                            ' itself is converted at the end. Converting A first would apply the
                            ' factor twice.
                            W = A * P3.Steel(P3.WaleSections(WL_Index).SteelMatIndex).g * P3.GeneralInfo.ConvDX ^ 2
                            Ixx = P3.WaleSections(WL_Index).BM.Ixx
                            Iyy = P3.WaleSections(WL_Index).BM.Iyy
                            J = P3.WaleSections(WL_Index).BM.J
                            v = P3.Steel(P3.WaleSections(WL_Index).SteelMatIndex).v
                            ' A non-positive Poisson ratio falls back to 0.15, or 0.25 for timber.
                            If v <= 0 Then v = 0.15
                            ' Multiple beams scale area, inertias, torsion constant and weight
                            ' linearly, while E is unchanged. Example: 2 beams double each.
                            If P3.WaleSections(WL_Index).UseMultipleBeams Then
                                Dim B As Integer = P3.WaleSections(WL_Index).nBeams
                                A *= B
                                Ixx *= B
                                Iyy *= B
                                J *= B
                                W *= B
                            End If
                        Case 1
                            'Steel plates
                            'So far I have a rectangular hollow
                            A = P3.WaleSections(WL_Index).SL.A
                            ' This branch takes E and unit weight from the concrete list via
                            ' ConcMatIndex. v is not read from any material here, so the caller's
                            ' v is kept unless it is non-positive.
                            E = P3.Concrete(P3.WaleSections(WL_Index).ConcMatIndex).E
                            W = A * P3.Concrete(P3.WaleSections(WL_Index).ConcMatIndex).g * P3.GeneralInfo.ConvDX ^ 2
                            Ixx = RectIxx(P3.WaleSections(WL_Index).SL.Bf, P3.WaleSections(WL_Index).SL.H)
                            Iyy = RectIxx(P3.WaleSections(WL_Index).SL.H, P3.WaleSections(WL_Index).SL.Bf)
                            ' J is taken as sqrt(Ixx^2+Iyy^2). Example: Ixx=3 and Iyy=4 give J=5.
                            J = Sqrt(Ixx ^ 2 + Iyy ^ 2)
                            If v <= 0 Then v = 0.15
                    End Select
                Case 1
                    'Hydraulic
                    A = P3.HydraulicWalers(WL_Index).MainSection.A
                    ' Hydraulic walers always use the first steel material for unit weight and
                    ' Poisson ratio.
                    W = A * P3.Steel(0).g * P3.GeneralInfo.ConvDX ^ 2
                    E = P3.HydraulicWalers(WL_Index).MainSection.E
                    Ixx = P3.HydraulicWalers(WL_Index).MainSection.Ixx
                    Iyy = P3.HydraulicWalers(WL_Index).MainSection.Iyy
                    J = P3.HydraulicWalers(WL_Index).MainSection.J
                    v = P3.Steel(0).v
                    If v <= 0 Then v = 0.15
                Case 2
                    'TIMBER
                    A = P3.TimberWalerSections(WL_Index).A
                    E = P3.TimberWalerSections(WL_Index).ReturnE(P3.GeneralInfo, P3.Timber)
                    W = A * P3.Timber(P3.TimberWalerSections(WL_Index).TimbMatIndex).g * P3.GeneralInfo.ConvDX ^ 2
                    Ixx = P3.TimberWalerSections(WL_Index).ReturnIxx()
                    Iyy = P3.TimberWalerSections(WL_Index).ReturnIyy()
                    J = Sqrt(Ixx ^ 2 + Iyy ^ 2)
                    v = P3.Timber(P3.TimberWalerSections(WL_Index).TimbMatIndex).v
                    If v <= 0 Then v = 0.25
                Case 3
                    'CONCRETE
                    A = P3.WaleSections(WL_Index).SL.A
                    E = P3.Concrete(P3.WaleSections(WL_Index).SL.ConcMatIndex).E
                    v = P3.Concrete(P3.WaleSections(WL_Index).SL.ConcMatIndex).v
                    W = A * P3.Concrete(P3.WaleSections(WL_Index).ConcMatIndex).g * P3.GeneralInfo.ConvDX ^ 2
                    Ixx = P3.WaleSections(WL_Index).SL.Ixx
                    Iyy = P3.WaleSections(WL_Index).SL.Iyy
                    J = Sqrt(Ixx ^ 2 + Iyy ^ 2)
                    If v <= 0 Then v = 0.15
            End Select
            ' Conversion to internal units: area by ConvDX^2, inertias and J by ConvDX^4.
            A *= P3.GeneralInfo.ConvDX ^ 2
            E *= P3.GeneralInfo.ConvFY / (P3.GeneralInfo.ConvDX ^ 2) 'E factor is converted to forces, therefore the Utility to get to internal units should be converted once more with dx^2
            Ixx *= P3.GeneralInfo.ConvDX ^ 4
            Iyy *= P3.GeneralInfo.ConvDX ^ 4
            J *= P3.GeneralInfo.ConvDX ^ 4
            ' G uses the converted E. Example: v=0.15 gives G = E/2.3.
            G = E / (2 * (1 + v))
        End Sub

        ''' <summary>
        ''' Links this segment's ends to segments on the same perimeter at the same elevation (Z
        ''' rounded to 3 decimals) that share an end node. Only entries from iStart onward are
        ''' searched. An end with no match keeps its previous index and tag.
        ''' </summary>
        Public Sub ReconnectToAttachedWalers(ByRef WL As List(Of WaleSegment), iStart As Integer)
            'Locate attached walers and update tags and start/end walers
            Dim connectedToStart As Boolean, connectedToEnd As Boolean
            ' Segments tied to a bracing line are never linked, whether as this segment or as a
            ' candidate.
            If ConnectToBracingLine = False Then
                For I = iStart To WL.Count - 1
                    ' Skips itself by tag. An empty or Nothing Me.Tag disables all linking.
                    If WL(I).Tag <> Me.Tag And Me.Tag <> "" Then
                        If Not WL(I).ConnectToBracingLine Then
                            If WL(I).WP_Index = WP_Index AndAlso Math.Round(WL(I).Z, 3) = Math.Round(Z, 3) Then
                                'Same perimeter, same elevation. Check nodes once we have established both waler segments lie on the same perimeter at the same elevation

                                'Find commons
                                If N1() = WL(I).N1() Then
                                    StartWalerIndex = I
                                    StartWalerTag = WL(I).Tag
                                    connectedToStart = True
                                ElseIf N1() = WL(I).N2() Then
                                    StartWalerIndex = I
                                    StartWalerTag = WL(I).Tag
                                    connectedToStart = True
                                End If
                                If N2() = WL(I).N1() Then
                                    EndWalerIndex = I
                                    EndWalerTag = WL(I).Tag
                                    connectedToEnd = True
                                ElseIf N2() = WL(I).N2() Then
                                    EndWalerIndex = I
                                    EndWalerTag = WL(I).Tag
                                    connectedToEnd = True
                                End If
                                ' Stops once both ends are found. Until then, a later match
                                ' overwrites an earlier one on the same end.
                                If connectedToStart And connectedToEnd Then
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End Sub
    End Class
End Module

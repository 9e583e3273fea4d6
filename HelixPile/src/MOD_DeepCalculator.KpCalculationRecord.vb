Option Explicit On
Imports System.Math
Imports MathNet.Numerics
Imports System.Data.SqlTypes
Imports DeepExCloud

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Appends a text echo and an XML derivation of how Kp was found at node MyN. No pressure or
    ''' coefficient is changed here.
    ''' </summary>
    Public Sub KP_calculation_RecordXML(ByRef tempECHO As String, ByRef MySpaceS As String,
                                     ByRef MyW As WallResults, ByRef MyST As Stage, ByRef EQ_No As Integer,
                                     ByRef i As Integer, ByRef MyN As Integer, ByRef SP As SoilSpring,
                                     ByRef SVEatSpring As Double, ByRef SHpassive As Double, ByRef Kp As Double,
                                     ByRef Ax As Double, ByRef Ay As Double, ByRef MyXML As MyXML_Result,
                                     ByRef ALPHArad As Double, ByRef DFR As Double, ByRef GetToHorizontal As Boolean,
                                     ByRef Bwall As Double, ByRef Soils As List(Of Soil), ByRef MyI As ProjectInformation)

        Dim horizOption As String = ""


        'Echo Cohesive Results

        'write into echo text file
        tempECHO &= MySpaceS & "* Sample resisting pressure calculations Elevation: " & Math.Round(MyW.RES.EL(i), 3) & MyI.UnitL & vbCrLf
        ' Angles arrive in radians and are shown in degrees.
        tempECHO &= MySpaceS & "*     Soil: " & Soils(SP.SoilIndex(MyN)).Name &
            ", Soil Friction= " & Math.Round(SP.Fr(MyN) * 180 / PI, 2) & "deg, " &
            "Surface angle= " & Math.Round(ALPHArad * 180 / PI, 2) & "deg, " &
            "wall friction DFR= " & Math.Round(DFR * 180 / PI, 2) & "deg" & vbCrLf

        'XML output
        With MyXML
            .Add_SimpleText("Sample resisting pressure calculations at El. " & Math.Round(MyW.RES.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(SP.SoilIndex(MyN)).Name)
            .Add_SimpleEqual("Soil friction angle " & GREEK_PHI, "", Math.Round(SP.Fr(MyN) * 180 / PI, 2), "deg.")
            .Add_SimpleEqual("Surface angle " & GREEK_ALPHA, "surface", Math.Round(ALPHArad * 180 / PI, 2), "deg.")
            .Add_SimpleEqual("Wall friction angle " & GREEK_DELTA, "", Math.Round(DFR * 180 / PI, 2), "deg.")

        End With

        If (Ax <> 0 Or Ay <> 0) Then
            tempECHO &= MySpaceS & "*     Seismic Ax= " & Math.Round(Ax, 3) & "g, Az= " & Math.Round(Ay, 3) & "g" & vbCrLf
        End If


        ''EQ_No = 0 'Coulumb
        ''EQ_No = 1 'Buttee tables
        ''EQ_No = 2 'DM7 figure 6
        ''EQ_No = 3 'Lancellota
        ''EQ_No = 4 'EC7
        ''EQ_No = 5 'EC7 - Orr 2017
        ''EQ_No = 6 'Coulumb Das Book

        If GetToHorizontal Then horizOption = ".Horizontal"

        ' A zero friction angle with a sloped surface takes precedence over the selected EQ_No
        ' method.
        If SP.Fr(MyN) = 0 And ALPHArad <> 0 Then
            tempECHO &= MySpaceS & "*     Approximate solution: Soil likely a clay, with surface angle Kp = wedge area 45 degrees/ theoretical wedge area zero degrees => Kp= " & Math.Round(Kp, 3) & vbCrLf

            With MyXML
                .Add_SimpleText("Approximate solution: Soil likely a clay, with surface angle Kp = wedge area 45 degrees divided by theoretical wedge area for horizontal ground.")
                .Add_SimpleEqual("K", "p", Math.Round(Kp, 3), " approximate clay wedge")
            End With

            If Ax <> 0 Or Ay <> 0 Then
                tempECHO &= MySpaceS & "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." & vbCrLf
                With MyXML
                    .Add_SimpleText("Note: Kp approximation does not include reductions for seismic effects.")
                End With
            End If

        ElseIf EQ_No = 0 Then 'Coulumb
            tempECHO &= MySpaceS & "*     Coulomb method: Kp" & horizOption & " = " & Math.Round(Kp, 3) & vbCrLf
            Coulomb_Kp(SP.Fr(MyN), ALPHArad, Bwall, DFR, True, GetToHorizontal, Ax, Ay, MyXML)

        ElseIf EQ_No = 1 Then 'Buttee tables
            tempECHO &= MySpaceS & "*     Buttee table interpolate (Caquot-Kerisel) Kp" & horizOption & " = " & Math.Round(Kp, 3) & vbCrLf
            With MyXML
                .Add_SimpleEqual("K", "p.Caquot", Math.Round(Kp, 3), " from Caquot tabulated values.,")
            End With

            If Ax <> 0 Or Ay <> 0 Then
                tempECHO &= MySpaceS & "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." & vbCrLf
                With MyXML
                    .Add_SimpleText("Note: Caquot-Kerisel tables do not include reduction for seismic effects.")
                End With
            End If

        ElseIf EQ_No = 2 Then 'DM7 Figure 6
            tempECHO &= MySpaceS & "*     DM7.2 Fig. 6: Kp" & horizOption & " = " & Math.Round(Kp, 3) & vbCrLf
            With MyXML
                .Add_SimpleEqual("K", "p.DM7.2", Math.Round(Kp, 3), " from fitted equations NAVFAC Fig. 6,")
            End With

            If Ax <> 0 Or Ay <> 0 Then
                tempECHO &= MySpaceS & "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." & vbCrLf
                With MyXML
                    .Add_SimpleText("Note: Caquot-Kerisel tables do not include reduction for seismic effects.")
                End With
            End If


        ElseIf EQ_No = 3 Then 'Lancellota
            MyXML.Add_SimpleText("Determine Kp according to Lancellotta:")
            tempECHO &= MySpaceS & "*     Lancellota equation (includes seismic) Kp" & horizOption & " = " & Math.Round(Kp, 3) & vbCrLf
            ' Lancellotta includes seismic effects, so no seismic warning is written here.
            Lancellota_Kp(SP.Fr(MyN), ALPHArad, DFR, True, True, Ax, Ay, MyXML)

        ElseIf EQ_No = 4 Then 'EC7
            MyXML.Add_SimpleText("Determine Kp according to EC7:")
            tempECHO &= MySpaceS & "*     EC7 analytical method: Kp" & horizOption & " = " & Math.Round(Kp, 3) & vbCrLf
            tempECHO &= MySpaceS & "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." & vbCrLf
            EC7_Kp(SP.Fr(MyN), ALPHArad, Bwall, DFR, True, True, MyXML)

        ElseIf EQ_No = 5 Then 'EC7 Orr
            MyXML.Add_SimpleText("Determine Kp according to EC7 as modified by Orr 2017:")
            tempECHO &= MySpaceS & "*     EC7.Orr : Kp" & horizOption & " = " & Math.Round(Kp, 3) & vbCrLf
            tempECHO &= MySpaceS & "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." & vbCrLf
            EC7_Kp_Orr(SP.Fr(MyN), ALPHArad, Bwall, DFR, True, True, MyXML)

        ElseIf EQ_No = 6 Then 'Coulumb Das Book
            tempECHO &= MySpaceS & "*     Coulomb method (Das): Kp" & horizOption & " = " & Math.Round(Kp, 3) & vbCrLf
            Coulomb_Kp_DAS3(SP.Fr(MyN), ALPHArad, Bwall, DFR, True, GetToHorizontal, Ax, Ay, MyXML)
        End If


        ' The same Kp value is printed as the horizontal coefficient whatever horizOption says.
        ' Kp, SVEatSpring and SHpassive come from the caller and are only shown rounded.
        tempECHO &= MySpaceS & "*  sh.passive = kP.hor x sv' + 2 x c' (kP.hor)^0.5 = " & Math.Round(Kp, 3) & " x " & Math.Round(SVEatSpring, 3) & " + 2 x " & Math.Round(SP.c(MyN), 3) & " x (" & Math.Round(Kp, 3) & ")^0.5" & " = " & Math.Round(SHpassive, 3) & " " & MyI.UnitS & vbCrLf
        tempECHO &= vbCrLf

    End Sub


    Public Sub Resist_Kp_IgnorePassiveOverDepth(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef DepthIgnore As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
        ' Any runtime error jumps to the end, leaving whatever elements were already zeroed as
        ' they are.
        On Error GoTo L0

        Dim EL_Surface As Double
        Dim Depth_Ignore_EL As Double
        Dim jj As Integer
        Dim iiAtElignore As Integer
        If DR_SIDE <= 0 Then
            EL_Surface = ST.SurfaceR(0).Y
        Else
            EL_Surface = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        End If

        'evaluate depth to ignore & find wall element at this depth
        Depth_Ignore_EL = Math.Max(EL_Surface - DepthIgnore, ST.WallBottomActive)
        ' Depth_Ignore_EL is clamped so it never falls below the active wall bottom. For example,
        ' with the surface at 10, a depth to ignore of 3 and the wall bottom at 8, it becomes 8,
        ' not 7.
        iiAtElignore = Find_iAtEL(MyW, Depth_Ignore_EL)
        ' This can only exit when the active wall bottom lies above the resisting surface.
        If Depth_Ignore_EL > EL_Surface Then Exit Sub

        'set element force to zero for setting passive resistance to zero
        If DR_SIDE <= 0 Then
            If OptRecordXML Then MyXML.Add_SimpleText("Ignore passive resistance for a depth of " & Math.Round(DepthIgnore, 3) & MyI.UnitL & " on right side.")
            ' Both ends of every element are zeroed, from the excavation node down to the element
            ' just above the one at the ignore elevation.
            For jj = MyW.RES.iExc(MyN) To iiAtElignore - 1
                MyW.SpRI(jj).Sp(MyN) = 0
                MyW.SpRJ(jj).Sp(MyN) = 0
                MyW.SpRI(jj).R(MyN) = 0
                MyW.SpRJ(jj).R(MyN) = 0
            Next
            'this element retains passive resistance at lower end
            jj = iiAtElignore
            MyW.SpRI(jj).Sp(MyN) = 0
            MyW.SpRI(jj).R(MyN) = 0
        Else
            If OptRecordXML Then MyXML.Add_SimpleText("Ignore passive resistance for a depth of " & Math.Round(DepthIgnore, 3) & MyI.UnitL & " on left side.")
            For jj = MyW.RES.iExc(MyN) To iiAtElignore - 1
                MyW.SpLI(jj).Sp(MyN) = 0
                MyW.SpLJ(jj).Sp(MyN) = 0
                MyW.SpLI(jj).R(MyN) = 0
                MyW.SpLJ(jj).R(MyN) = 0
            Next
            'this element retains passive resistance at lower end
            jj = iiAtElignore
            MyW.SpLI(jj).Sp(MyN) = 0
            MyW.SpLI(jj).R(MyN) = 0

        End If
L0:
    End Sub
    Public Sub Resist_Passive_SofteningCohesion(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef RS_SIDE As Integer, ByRef ST As Stage, ByRef MyWinst As WallInstance, ByRef MyI As ProjectInformation)

        Dim jMat As Integer
        Dim EL_Surface As Double
        Dim iiAtEl As Integer
        Dim CohesionFactor As Double
        Dim phiMax As Double                 'adhesion percentage of the wall instance.

        'set adhesion percentage of the wall instance.
        phiMax = MyWinst.adhesionPerSu

        If RS_SIDE > 0 Then
            EL_Surface = ST.SurfaceR(0).Y
        Else
            EL_Surface = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        End If
        ' A negative index means the surface elevation was not matched to a node, and nothing is
        ' softened.
        iiAtEl = Find_iAtEL(MyW.RES.EL, EL_Surface)


        If Not iiAtEl < 0 Then
            ' A softening depth of zero or less skips softening, which also avoids dividing by
            ' zero below.
            If Not ST.RES_PassiveSofteningDepth <= 0 Then
                With ST
                    ' Percent becomes a ratio; for example, 50 becomes 0.5.
                    Dim phiCoh As Double = phiMax / 100                     'adhesion ratio
                    Dim jj As Integer
                    If RS_SIDE = 1 Then 'right side
                        'start at element at which softening friction angle below zero is not modified
                        For jj = iiAtEl To MyW.Nd
                            'calculate factor to reduce cohesion with depth
                            CohesionFactor = (EL_Surface - MyW.RES.EL(jj)) / .RES_PassiveSofteningDepth
                            ' The factor grows linearly from 0 at the surface to 1 at the
                            ' softening depth. With the surface at 10 and a softening depth of 2,
                            ' a node at 9 gets 0.5, so cohesion is halved. The exit relies on node
                            ' elevations decreasing with index.
                            If CohesionFactor > 1 Then Exit For
                            MyW.SpRI(jj).c(MyN) *= CohesionFactor
                            MyW.SpRJ(jj).c(MyN) *= CohesionFactor

                            'modify base friction angle by same proportion as cohesion. Calculate final Kp for friction angle.
                            SoilSpringPressuresKpBase(MyN, MyW.SvR(jj, MyN), MyW.SpRI(jj), ST, phiCoh, False, Nothing, MyW.SvTR(jj, MyN), MyI)
                            SoilSpringPressuresKpBase(MyN, MyW.SvR(jj, MyN), MyW.SpRJ(jj), ST, phiCoh, False, Nothing, MyW.SvTR(jj, MyN), MyI)
                        Next jj
                    Else
                        ' Any RS_SIDE other than 1 is handled as the left side. Because it is
                        ' passed ByRef, the caller also sees -1.
                        RS_SIDE = -1 'left side
                        For jj = iiAtEl To MyW.Nd
                            'calculate factor to reduce cohesion with depth
                            CohesionFactor = (EL_Surface - MyW.RES.EL(jj)) / .RES_PassiveSofteningDepth
                            If CohesionFactor > 1 Then Exit For
                            MyW.SpLI(jj).c(MyN) *= CohesionFactor
                            MyW.SpLJ(jj).c(MyN) *= CohesionFactor

                            'modify base friction angle by same proportion as cohesion. Calculate final Kp for friction angle.
                            SoilSpringPressuresKpBase(MyN, MyW.SvL(jj, MyN), MyW.SpLI(jj), ST, phiCoh, False, Nothing, MyW.SvTL(jj, MyN), MyI)
                            SoilSpringPressuresKpBase(MyN, MyW.SvL(jj, MyN), MyW.SpLJ(jj), ST, phiCoh, False, Nothing, MyW.SvTL(jj, MyN), MyI)
                        Next jj
                    End If

                End With
            End If
        End If
    End Sub


    Public Sub Resist_Custom(ByRef MyN As Integer, ByRef RS_Side As Integer, ByRef MyW As WallResults, ByRef ST As Stage)
        'code to override resisting pressures with custom pressures

        Dim i, j, iAtEl As Integer
        Dim dPdY As Double             'slope of show between passive pressures
        Dim Pb As Double               'pressure on left or right of this element
        Dim NodeCount As Integer = MyW.Nd
        Dim Pr(NodeCount) As Double   'pressure at element right elevation
        Dim Pl(NodeCount) As Double   'pressure at element left elevation

        'record custom pressures at each wall node
        'zero passive pressures as this may be a change to the default soil layer resistance, which may no longer be correct. 
        Dim pointCount As Integer = ST.RES_PRESS.PT.Count - 1
        ' pointCount is the last index. A value above 0 means at least two points, giving a
        ' piecewise profile. A value of 0 means a single point with constant pressure below it.
        ' For an empty list, all pressures stay zero and still overwrite R below.
        If pointCount > 0 Then
            For j = 0 To pointCount - 1
                'walk through list of custom pressures and transfer them to pressure results
                'if increasing in elevation, transfer values at wall nodes below pressure

                If ST.RES_PRESS.Y(j + 1) < ST.RES_PRESS.Y(j) Then
                    Try
                        dPdY = (ST.RES_PRESS.P(j + 1) - ST.RES_PRESS.P(j)) / (ST.RES_PRESS.Y(j + 1) - ST.RES_PRESS.Y(j))
                    Catch ex As Exception

                    End Try
                    'fill out the pressures at all wall elements
                    For i = 0 To MyW.Nd
                        'change point pressures at nodes within pressure range
                        If MyW.RES.EL(i) <= ST.RES_PRESS.Y(j) And MyW.RES.EL(i) >= ST.RES_PRESS.Y(j + 1) Then
                            ' Linear interpolation between points. For P=10 at Y=5 and P=30 at
                            ' Y=3, dPdY = 20/-2 = -10, so a node at 4 gets 10 + (-10)(4-5) = 20.
                            Pb = ST.RES_PRESS.P(j) + dPdY * (MyW.RES.EL(i) - ST.RES_PRESS.Y(j))
                            Pr(i) = Pb
                            Pl(i) = Pb
                        End If
                        ' Node elevations are assumed to decrease with index, so later nodes lie
                        ' below this segment.
                        If MyW.RES.EL(i) < ST.RES_PRESS.Y(j + 1) Then Exit For
                    Next i

                ElseIf ST.RES_PRESS.Y(j) = ST.RES_PRESS.Y(j + 1) Then
                    'this a vertical step function.  
                    For i = 0 To MyW.Nd - 1
                        If ST.RES_PRESS.Y(j) <= MyW.RES.EL(i) And ST.RES_PRESS.Y(j) > MyW.RES.EL(i + 1) Then
                            Pr(i) = ST.RES_PRESS.P(j)
                            Pl(i) = ST.RES_PRESS.P(j + 1)
                        End If
                    Next
                End If
            Next
            'zero pressure at first point below custom pressure
            iAtEl = Find_iAtEL(MyW, ST.RES_PRESS.Y(0))
            If Not iAtEl < 0 Then Pr(iAtEl) = 0

        ElseIf pointCount = 0 Then
            Pb = ST.RES_PRESS.P(0)

            For i = 0 To MyW.Nd
                If MyW.RES.EL(i) < ST.RES_PRESS.Y(0) Then
                    Pr(i) = Pb
                    Pl(i) = Pb
                End If
                If MyW.RES.EL(i) = ST.RES_PRESS.Y(0) Then
                    Pr(i) = 0
                    Pl(i) = Pb
                End If
            Next
        End If
        ' The J end at the last node always carries zero pressure.
        Pl(MyW.Nd) = 0
        ' An RS_Side other than -1 or 1 writes nothing.
        If RS_Side = -1 Then
            'load elements if on left resisting side
            For i = 0 To MyW.Nd
                MyW.SpLI(i).R(MyN) = Pr(i)
                MyW.SpLJ(i).R(MyN) = Pl(i)
            Next i
        ElseIf RS_Side = 1 Then
            'load elements if on right resisting side
            For i = 0 To MyW.Nd
                MyW.SpRI(i).R(MyN) = Pr(i)
                MyW.SpRJ(i).R(MyN) = Pl(i)
            Next i
        End If

    End Sub


End Module

' Fills per-stage water pressure arrays for the left and right faces of a wall, at the node
' elevations in MyW.RES.EL, using one of three models. Water_Hydrostatic sizes the stage arrays,
' picks the left and right water levels and writes pure hydrostatic pressures. Water_SimpleFlow
' picks the levels the same way, sums wetted layer length over vertical permeability along the
' path down the left face and up the right, and spreads the head loss node by node.
' Water_Balanced1D runs Water_Hydrostatic, then bends each face linearly toward the mean pressure
' at the wall tip. Water_SimpleFlow does not resize, so its arrays must already hold stage MyN.
Imports Clipper2Lib
Imports DeepExCloud

Partial Module MODwater
    ''' <summary>
    ''' Writes head and pressure for stage n into HTL/HTR/WpresL/WpresR. Other stages are kept
    ''' unless the arrays had to be rebuilt.
    ''' </summary>
    Public Sub Water_Hydrostatic(ByVal n As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef DS As DesignSection, ByRef MyScratch As ScratchWriter)
        Dim I As Integer, j As Integer
        ' The second array dimension is sized to nStages, so n must lie in 0..nStages.
        Dim nStages As Integer = DS.GetNumberOfStages

        ' Pressure is g times head divided by convW. convW is 1000 by default, or 1/ConvG for
        ' Metric2 and later systems.
        Dim convW As Double = 1000.0
        If DS.ProjectInfo.UnitSystem >= eUnitSystem.Metric2 Then convW = 1.0 / DS.ProjectInfo.ConvG


        ' Reading the last slot of HTL only probes the size. If the arrays are missing or too
        ' small, the inner handler grows them and keeps earlier stages. ReDim Preserve can only
        ' change the last dimension, so if nd changed that fails too, and the outer handler
        ' reallocates HTL, HTR, WpresL, WpresR and the wave and flow arrays empty.
        Try
            Try
                If MyW.HTL(MyW.nd, nStages) Then
                End If
            Catch ex As Exception
                ReDim Preserve MyW.HTL(MyW.nd, nStages), MyW.HTR(MyW.nd, nStages)
                ReDim Preserve MyW.WpresL(MyW.nd, nStages), MyW.WpresR(MyW.nd, nStages)
                ReDim Preserve MyW.uWaveL(MyW.nd, nStages), MyW.uWaveR(MyW.nd, nStages), MyW.uFlowL(MyW.nd, nStages), MyW.uFlowR(MyW.nd, nStages)
            End Try
        Catch ex As Exception
            ReDim MyW.HTL(MyW.nd, nStages), MyW.HTR(MyW.nd, nStages)
            ReDim MyW.WpresL(MyW.nd, nStages), MyW.WpresR(MyW.nd, nStages)
            ReDim MyW.uWaveL(MyW.nd, nStages), MyW.uWaveR(MyW.nd, nStages), MyW.uFlowL(MyW.nd, nStages), MyW.uFlowR(MyW.nd, nStages)
        End Try

        Dim HWnew As Double
        Dim HWRnew As Double
        Dim ChangeMade As Boolean = False
        Dim dir As Integer

        Dim Y As Double
        Dim zTmp As Double

        ' Default levels are MyGWT.Z on the left and MyGWT.Zexc on the right, unless a custom
        ' surface or the lining rule below replaces them.
        HWnew = MyGWT.Z
        ' zTmp is the elevation of the last left-surface point and Y the first right-surface
        ' point. With no right surface, Y equals zTmp, so the lining test falls into its
        ' equal-surface branch.
        j = MyST.SurfaceL.GetUpperBound(0)
        zTmp = MyST.SurfaceL(j).Y
        If MyST.SurfaceR IsNot Nothing Then
            Y = MyST.SurfaceR(0).Y
        Else
            Y = zTmp
        End If
        HWRnew = MyGWT.Zexc
        ' If reading the custom surface throws, for example when SurfaceR is Nothing, the levels
        ' already set stay. A failure on the right read keeps the custom left level with Zexc on
        ' the right.
        Try
            If MyGWT.UseCustomSurface Then
                HWnew = MyGWT.CustomSurface.Y_Surface(MyW.RES.x)
                HWRnew = MyGWT.CustomSurface.Y_Surface(MyST.SurfaceR(0).X)
                If MyScratch Is Nothing = False Then MyScratch.WriteMSG(vbTab & "Water levels determined from custom water surface line")
            End If
        Catch ex As Exception
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG(vbTab & "Error with water levels determined from custom water surface line")
        End Try
        ' With lining, both levels become the higher of the two. dir records which face is
        ' unloaded above its own ground. Example: zTmp=10, Y=5, left 8, right 3 gives both 8 and
        ' dir=1, so right pressures above elevation 5 are zeroed below.
        If MyGWT.UseLining = True Then
            If zTmp > Y Then
                If Math.Max(HWRnew, HWnew) > Y Then
                    ChangeMade = True
                    dir = 1
                    HWRnew = Math.Max(HWRnew, HWnew)
                    HWnew = HWRnew
                End If
            ElseIf zTmp < Y Then
                If Math.Max(HWRnew, HWnew) > zTmp Then
                    ChangeMade = True
                    dir = -1
                    HWRnew = Math.Max(HWRnew, HWnew)
                    HWnew = HWRnew
                End If
            Else
                If HWnew > HWRnew Then
                    ChangeMade = True
                    dir = 1
                    HWRnew = Math.Max(HWRnew, HWnew)
                    HWnew = HWRnew
                ElseIf HWnew < HWRnew Then
                    ChangeMade = True
                    dir = -1
                    HWRnew = Math.Max(HWRnew, HWnew)
                    HWnew = HWRnew
                End If
            End If
        End If
        If MyScratch Is Nothing = False Then MyScratch.WriteMSG(vbTab & "            Water level at left:   HWleft = " & HWnew)
        If MyScratch Is Nothing = False Then MyScratch.WriteMSG(vbTab & "           Water level at right:  HWright = " & HWRnew)

        ' Only nodes at or above the active wall bottom are loaded. Without a right surface, LL is
        ' the lowest node, so every node qualifies.
        Dim LL As Double = MyST.WallBottomActive
        If MyST.SurfaceR Is Nothing Then
            LL = Array_FindMin(MyW.RES.EL)
        End If
        For I = 0 To MyW.nd
            ' Nodes below LL get zero pressure, but their HTL/HTR entries are left as they were.
            If MyW.RES.EL(I) >= LL Then
                ' Head is clipped at zero above the water level. Example: level 10, node 6 gives
                ' head 4 and pressure g*4/convW.
                MyW.HTL(I, n) = Math.Max(HWnew - MyW.RES.EL(I), 0.0)
                MyW.HTR(I, n) = Math.Max(HWRnew - MyW.RES.EL(I), 0.0)
                ' g is always read from stage 0's water data, whatever stage n is being filled.
                MyW.WpresL(I, n) = DS.Staging(0).Water.g * MyW.HTL(I, n) / convW
                ' With the right ground higher (dir=-1), water on the left stands only below the
                ' left ground, so pressure above zTmp is removed.
                If ChangeMade = True And dir = -1 Then
                    If MyW.RES.EL(I) > zTmp Then
                        MyW.WpresL(I, n) = 0.0
                    End If
                End If
                MyW.WpresR(I, n) = DS.Staging(0).Water.g * MyW.HTR(I, n) / convW
                If ChangeMade = True And dir = 1 Then
                    If MyW.RES.EL(I) > Y Then
                        MyW.WpresR(I, n) = 0.0
                    End If
                End If
            Else
                MyW.WpresL(I, n) = 0.0
                MyW.WpresR(I, n) = 0.0
            End If
        Next

    End Sub


    ''' <summary>
    ''' Seepage model in which flow runs down the high-water face, under the tip and up the other
    ''' face. Qtot is the head difference divided by the summed length/Kz of the wetted layers. Each
    ''' face's head then changes by Qtot*dz/Kz per node segment below its ground.
    ''' </summary>
    Public Sub Water_SimpleFlow(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByVal MyBL As Boring, ByRef MySoils As List(Of soil), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef GW As MODwater.GroundWater, ByRef MyScratch As ScratchWriter, ByVal MyBR As Boring)
        Dim i As Integer
        ' Layer arrays use 1-based layer numbers. Hav and Hav2 are sized one past the layer count,
        ' so slot 0 is spare.
        Dim nL As Integer = MyBL.MyLayers.Count + 1
        Dim nR As Integer = MyBR.MyLayers.Count + 1
        Dim hli() As Double = New Double(nL) {}
        Dim hri() As Double = New Double(nR) {}
        Dim Hav(nL) As Double
        Dim Hav2(nR) As Double
        Dim j As Double
        Dim HWL As Double
        Dim HWR As Double
        Dim ZTmp As Double, Y As Double
        Dim DeltaH As Double
        Dim GradTot As Double
        Dim hp As Double
        Dim HW1 As Double
        Dim NplyL As Integer, NplyR As Integer
        Dim NlyrELW, NlyrLft, NlyrRight As Integer

        Dim convW As Double = 1000.0
        If MyI.UnitSystem >= eUnitSystem.Metric2 Then convW = 1.0 / MyI.ConvG

        Dim pLine1 As String = ControlChars.Tab & ControlChars.Tab
        Dim ChangeMade As Boolean = False
        Dim dir As Integer

        Dim iTmp As Integer

        HWL = MyGWT.Z
        ' From here on, nL holds the last left-surface index, not the layer count.
        nL = MyST.SurfaceL.GetUpperBound(0)
        ZTmp = MyST.SurfaceL(nL).Y
        ' SurfaceR must exist here. Unlike Water_Hydrostatic, there is no fallback to the left
        ' surface.
        Y = MyST.SurfaceR(0).Y
        HWR = MyGWT.Zexc
        Try
            If MyGWT.UseCustomSurface Then
                HWL = MyGWT.CustomSurface.Y_Surface(MyW.RES.x)
                HWR = MyGWT.CustomSurface.Y_Surface(MyST.SurfaceR(0).X)
                If MyScratch Is Nothing = False Then MyScratch.WriteMSG(vbTab & "Water levels determined from custom water surface line")
            End If
        Catch ex As Exception
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG(vbTab & "Error with water levels determined from custom water surface line")
        End Try

        ' Same lining rule as in Water_Hydrostatic: both levels are raised to the higher one, and
        ' dir marks the face to unload above its ground.
        If MyGWT.UseLining = True Then
            If ZTmp > Y Then
                If Math.Max(HWR, HWL) > Y Then
                    ChangeMade = True
                    dir = 1
                    HWR = Math.Max(HWR, HWL)
                    HWL = HWR
                End If
            ElseIf ZTmp < Y Then
                If Math.Max(HWR, HWL) > ZTmp Then
                    ChangeMade = True
                    dir = -1
                    HWR = Math.Max(HWR, HWL)
                    HWL = HWR
                End If
            Else
                If HWL > HWR Then
                    ChangeMade = True
                    dir = 1
                    HWR = Math.Max(HWR, HWL)
                    HWL = HWR
                ElseIf HWL < HWR Then
                    ChangeMade = True
                    dir = -1
                    HWR = Math.Max(HWR, HWL)
                    HWL = HWR
                End If
            End If
        End If

        If MyScratch Is Nothing = False Then MyScratch.WriteMSG(pLine1 & "Water level at left:    HWleft = " & HWL)
        If MyScratch Is Nothing = False Then MyScratch.WriteMSG(pLine1 & "Water level at right:  HWright = " & HWR)

        ' DeltaH is positive when the left level is higher. Only its size matters later, since
        ' Qtot is made absolute and direction comes from DhSign.
        DeltaH = HWL - HWR
        Dim ElWall As Double = MyW.RES.Top - MyW.RES.L
        ElWall = MyST.WallBottomActive

        ' Layer lengths and GradTot are built only when both levels lie strictly above the wall
        ' tip. Otherwise GradTot stays 0.
        If Not (HWL = HWR And ElWall = HWL) AndAlso Not (Math.Min(HWL, HWR) <= ElWall) Then

            ' NlyrELW and NlyrLft find the layers whose top/next-top band holds the tip and the
            ' lower of left level and left ground. The deepest layer is tested after the loop
            ' because it has no next top.
            NplyL = MyBL.Nlayers
            ' locating the elevations on the borings
            For i = 1 To NplyL - 1
                If ElWall <= MyBL.MyLayers(i).EL And ElWall >= MyBL.MyLayers(i + 1).EL Then NlyrELW = i
                If Math.Min(HWL, ZTmp) <= MyBL.MyLayers(i).EL And Math.Min(HWL, ZTmp) >= MyBL.MyLayers(i + 1).EL Then NlyrLft = i
            Next
            i = NplyL
            If (ElWall <= MyBL.MyLayers(i).EL) Then NlyrELW = i
            If (Math.Min(HWL, ZTmp) < MyBL.MyLayers(i).EL) Then NlyrLft = i

            NplyR = MyBR.Nlayers
            For i = 1 To NplyR - 1
                If (ElWall <= MyBR.MyLayers(i).EL And ElWall >= MyBR.MyLayers(i + 1).EL) Then
                End If
                ' NlyrRight is the layer holding the lower of right level and right ground. It is
                ' used, like the other two, only in the log lines below.
                If (Math.Min(HWR, Y) <= MyBR.MyLayers(i).EL And Math.Min(HWR, Y) > MyBR.MyLayers(i + 1).EL) Then NlyrRight = i
            Next
            i = NplyR
            If ElWall <= MyBR.MyLayers(i).EL Then
            End If
            If (Math.Min(HWR, Y) <= MyBR.MyLayers(i).EL) Then NlyrRight = i
            ' determine the rate of flow 
            If NplyL = 1 Then
                NlyrELW = 0
                NlyrLft = 0
                Hav(1) = Math.Min(HWL, ZTmp) - ElWall
                If Hav(1) < 0 Or Hav2(1) < 0 Then
                    If Hav(1) >= 0 Then
                        DeltaH = HWL - ElWall
                        Hav2(1) = 0
                    Else
                        DeltaH = HWR - ElWall
                        Hav(1) = 0
                    End If
                End If
            End If
            If NplyR = 1 Then
                NlyrRight = 0
                Hav2(1) = Math.Min(HWR, Y) - ElWall
                If Hav2(1) < 0 AndAlso Hav(1) >= 0 Then
                    DeltaH = HWL - ElWall
                    Hav2(1) = 0
                End If
            End If

            If MyScratch Is Nothing = False Then MyScratch.WriteMSG(pLine1 & "Wall is embedded in layer     No.: " & NlyrELW)
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG(pLine1 & "Left water level is at layer  No.: " & NlyrLft)
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG(pLine1 & "Right water level is at layer No.: " & NlyrRight)

            ' For each left layer, Hav(i) is the part of the layer between the tip and the lower
            ' of HWL and ZTmp. Example: layers topped at 10 and 4, tip 0, HWL=7 below ground 12
            ' gives Hav(1)=3 (7 to 4).
            If NplyL > 1 Then
                For i = 1 To NplyL - 1
                    If HWL <= ZTmp Then
                        If HWL >= ElWall Then
                            If HWL <= MyBL.MyLayers(i + 1).EL Then Hav(i) = 0.0
                            If HWL <= MyBL.MyLayers(i).EL And HWL >= MyBL.MyLayers(i + 1).EL And HWL >= ElWall Then Hav(i) = HWL - Math.Max(MyBL.MyLayers(i + 1).EL, ElWall)
                            If HWL > MyBL.MyLayers(i).EL And MyBL.MyLayers(i + 1).EL >= ElWall Then Hav(i) = MyBL.MyLayers(i).EL - MyBL.MyLayers(i + 1).EL
                            If HWL > MyBL.MyLayers(i).EL And ElWall >= MyBL.MyLayers(i + 1).EL And ElWall <= MyBL.MyLayers(i).EL Then Hav(i) = MyBL.MyLayers(i).EL - ElWall
                        Else
                            Hav(i) = Hav(i)
                        End If
                    End If
                    ' Water above the left ground: the wetted band is capped at ZTmp instead of
                    ' HWL, and negative results are clipped to zero.
                    If HWL > ZTmp Then
                        If MyBL.MyLayers(i + 1).EL < ZTmp And MyBL.MyLayers(i).EL >= ZTmp And ElWall < MyBL.MyLayers(i + 1).EL Then Hav(i) = ZTmp - MyBL.MyLayers(i + 1).EL
                        If MyBL.MyLayers(i + 1).EL < ZTmp And MyBL.MyLayers(i).EL < ZTmp And ElWall < MyBL.MyLayers(i + 1).EL Then Hav(i) = MyBL.MyLayers(i).EL - MyBL.MyLayers(i + 1).EL
                        If MyBL.MyLayers(i + 1).EL < ElWall And MyBL.MyLayers(i).EL < ZTmp And MyBL.MyLayers(i).EL > ElWall Then Hav(i) = MyBL.MyLayers(i).EL - ElWall
                        If HWL <= MyBL.MyLayers(i).EL And HWL > MyBL.MyLayers(i + 1).EL And HWL > ElWall And ElWall > MyBL.MyLayers(i + 1).EL Then Hav(i) = HWL - ElWall
                        If MyBL.MyLayers(i).EL >= ZTmp And ElWall >= MyBL.MyLayers(i + 1).EL Then Hav(i) = ZTmp - ElWall
                        Hav(i) = Math.Max(Hav(i), 0.0)
                    End If
                Next i

                ' The deepest left layer has no next top, so its length runs from its top, or the
                ' lower of water and ground, down to the tip.
                If HWL >= ElWall Then
                    If ElWall < MyBL.MyLayers(NplyL).EL And HWL > ElWall Then
                        Hav(NplyL) = Math.Min(MyBL.MyLayers(NplyL).EL, Math.Min(HWL, ZTmp)) - ElWall
                    End If
                End If
                ' Advances i to the first layer with a nonzero wetted length.
                Hav(0) = 0.0
                i = 0
                If HWL >= ElWall Then
                    Do While Hav(i) = 0.0
                        i = i + 1
                        j = Hav(i)
                    Loop
                End If
            End If
            If NplyR > 1 Then
                ' Same per-layer wetted lengths for the right boring, bounded by HWR and the right
                ' ground Y.
                For i = 1 To NplyR - 1
                    If HWR <= Y Then
                        If HWR >= ElWall Then
                            If HWR <= MyBR.MyLayers(i).EL And HWR >= MyBR.MyLayers(i + 1).EL And HWR > ElWall Then Hav2(i) = HWR - MyBR.MyLayers(i + 1).EL
                            If HWR <= MyBR.MyLayers(i + 1).EL Then Hav2(i) = 0.0
                            If HWR > MyBR.MyLayers(i).EL And MyBR.MyLayers(i + 1).EL >= ElWall Then Hav2(i) = MyBR.MyLayers(i).EL - MyBR.MyLayers(i + 1).EL
                            If HWR <= MyBR.MyLayers(i).EL And HWR > MyBR.MyLayers(i + 1).EL And HWR > ElWall And ElWall > MyBR.MyLayers(i + 1).EL Then Hav2(i) = HWR - ElWall
                            If HWR >= MyBR.MyLayers(i).EL And MyBR.MyLayers(i + 1).EL <= ElWall Then Hav2(i) = MyBR.MyLayers(i).EL - ElWall
                        Else
                            i = i
                        End If
                    End If
                    If HWR > Y Then
                        If MyBR.MyLayers(i + 1).EL < Y And MyBR.MyLayers(i).EL >= Y And ElWall < MyBR.MyLayers(i + 1).EL Then Hav2(i) = Y - MyBR.MyLayers(i + 1).EL
                        If MyBR.MyLayers(i + 1).EL < Y And MyBR.MyLayers(i).EL < Y And ElWall < MyBR.MyLayers(i + 1).EL Then Hav2(i) = MyBR.MyLayers(i).EL - MyBR.MyLayers(i + 1).EL
                        If MyBR.MyLayers(i + 1).EL < ElWall And MyBR.MyLayers(i).EL < Y And MyBR.MyLayers(i).EL > ElWall Then Hav2(i) = MyBR.MyLayers(i).EL - ElWall
                        If HWR <= MyBR.MyLayers(i).EL And HWR > MyBR.MyLayers(i + 1).EL And HWR > ElWall And ElWall > MyBR.MyLayers(i + 1).EL Then Hav2(i) = HWR - ElWall
                        If MyBR.MyLayers(i).EL >= Y And ElWall >= MyBR.MyLayers(i + 1).EL Then Hav2(i) = Y - ElWall
                    End If
                    Hav2(i) = Math.Max(Hav2(i), 0.0)
                Next i

                ' The deepest left layer is filled again here, so it is set even when the left
                ' boring has one layer and the right has several.
                If HWL >= ElWall Then
                    If ElWall < MyBL.MyLayers(NplyL).EL And HWL > ElWall Then
                        Hav(NplyL) = Math.Min(MyBL.MyLayers(NplyL).EL, Math.Min(HWL, ZTmp)) - ElWall
                    End If
                End If
                If HWR >= ElWall Then
                    If ElWall < MyBR.MyLayers(NplyR).EL And HWR > ElWall Then
                        Hav2(NplyR) = Math.Min(MyBR.MyLayers(NplyR).EL, Math.Min(HWR, Y)) - ElWall
                    End If
                End If
            End If

            ' GradTot is the series resistance: each side's wetted length divided by that layer's
            ' vertical permeability. Example: one layer each, Kz=1, HWL=ZTmp=10, HWR=Y=4, tip 0
            ' gives 10+4=14.
            GradTot = 0.0
            For i = 1 To NplyL
                GradTot = GradTot + Hav(i) / MySoils(MyBL.MyLayers(i).LayerIndx).Kz
            Next i
            For i = 1 To NplyR
                GradTot = GradTot + Hav2(i) / MySoils(MyBR.MyLayers(i).LayerIndx).Kz
            Next i
            hp = 0.0
            HW1 = HWL
            ' When one level is below the tip, only the face with the higher level is loaded
            ' hydrostatically, the other face is zeroed, and the routine returns after clamping
            ' negatives.
            If HWL < ElWall Or HWR < ElWall Then
                If HWL >= ElWall Then
                    DeltaH = HWL - ElWall
                    HW1 = HWR
                    If MyScratch Is Nothing = False Then MyScratch.WriteMSG("          The left water table is above the wall bottom, while the right is below.")
                    For i = 0 To MyW.nd
                        MyW.WpresR(i, MyN) = 0.0
                        If MyW.RES.EL(i) >= ElWall Then
                            If MyW.RES.EL(i) >= ZTmp And MyW.RES.EL(i) <= HWL Then
                                hp = HWL - MyW.RES.EL(i)
                                MyW.WpresL(i, MyN) = hp * GW.g / convW
                            Else : MyW.WpresL(i, MyN) = 0
                            End If
                        End If
                    Next
                    Water_DoNotAllowNeg(MyW, MyN)
                    Exit Sub
                Else
                    DeltaH = HWR - ElWall
                    HW1 = HWL
                    If MyScratch Is Nothing = False Then MyScratch.WriteMSG(pLine1 & "The right water table is above the wall bottom, while the left is below.")
                    For i = 0 To MyW.nd
                        MyW.WpresL(i, MyN) = 0.0
                        If MyW.RES.EL(i) >= ElWall Then  'if embedded then must take layer thickness up to wall bottom
                            If MyW.RES.EL(i) >= ZTmp And MyW.RES.EL(i) <= HWR Then
                                hp = HWR - MyW.RES.EL(i)
                                MyW.WpresR(i, MyN) = hp * GW.g / convW
                            Else : MyW.WpresR(i, MyN) = 0
                            End If
                        End If
                    Next
                    Water_DoNotAllowNeg(MyW, MyN)
                    Exit Sub
                End If
            End If
        End If

        ' When both water levels are at or below the wall tip there is no flow under the wall.
        ' Both faces then get zero pressure at every node, not a hydrostatic profile.
        If HWL <= ElWall And HWR <= ElWall Then
            DeltaH = 0
            GradTot = 1
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG(pLine1 & "No flow to be considered.")
            For i = 0 To MyW.nd
                MyW.WpresL(i, MyN) = 0
                MyW.WpresR(i, MyN) = 0
            Next
        Else
            Dim Qtot As Double
            ' A zero GradTot gives no flow, so HW1 never changes below and each face is
            ' hydrostatic from its own level down to the tip. This covers one level above and one
            ' below the tip.
            If GradTot <> 0 Then
                Qtot = DeltaH / GradTot
            Else
                Qtot = 0.0
            End If
            ' Continuing the 14 example: DeltaH=6 gives Qtot=0.4286. The left head at the tip is
            ' 10-0.4286*10=5.714, and the right is 4+0.4286*4=5.714, so the two faces match at the
            ' tip.
            Qtot = Math.Abs(Qtot)
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG(pLine1 & "Total flow rate gradient calculation: Qtotal= " & Math.Abs(Qtot))
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG(pLine1 & "Assign water pressures for flow net on left")
            Dim DhSign As Integer = 1
            Try ' assign water pressures for flow net 
                ' flow net on left
                iTmp = 1
                HW1 = HWL
                ' The higher side loses head going down its face (DhSign=-1). The right side below
                ' uses the opposite sign, so the head there rises with depth.
                If HWL >= HWR Then DhSign = -1 Else DhSign = 1

                ' Node elevations must fall as i rises. iTmp follows the layer holding node i and
                ' moves past every layer top the node lies below.
                For i = 1 To MyW.nd
                    Do While iTmp + 1 <= NplyL AndAlso MyW.RES.EL(i) < MyBL.MyLayers(iTmp + 1).EL
                        iTmp = iTmp + 1
                    Loop
                    ' Keeps iTmp a valid left-layer number when the node lies below every layer
                    ' top.
                    If iTmp > NplyL Then iTmp = NplyL
                    ' Nodes at or above the left water level carry no pressure.
                    If HWL <= MyW.RES.EL(i) Then
                        MyW.WpresL(i, MyN) = 0.0
                    End If
                    If MyW.RES.EL(i) >= ElWall Then
                        ' Below the left ground, HW1 drops over the submerged part of the segment
                        ' from the previous node. Math.Min clips that segment to HWL, so the first
                        ' node under the water counts only its depth beneath the level.
                        If MyW.RES.EL(i) < ZTmp Then
                            If HWL > MyW.RES.EL(i) Then
                                HW1 = HW1 + DhSign * Qtot * (Math.Min(MyW.RES.EL(i - 1), HWL) - MyW.RES.EL(i)) / MySoils(MyBL.MyLayers(iTmp).LayerIndx).Kz
                                hp = HW1 - MyW.RES.EL(i)
                                MyW.WpresL(i, MyN) = hp * GW.g / convW
                            End If
                        ElseIf MyW.RES.EL(i) <= HWL Then
                            hp = HW1 - MyW.RES.EL(i)
                            MyW.WpresL(i, MyN) = hp * GW.g / convW
                        End If
                    Else
                        MyW.WpresL(i, MyN) = 0.0
                    End If

                    If ChangeMade = True And dir = -1 Then
                        If MyW.RES.EL(i) > ZTmp Then
                            MyW.WpresL(i, MyN) = 0.0
                        End If
                    End If

                Next
                ' Node 0 is done separately because the loop reads EL(i-1) and so starts at 1. It
                ' always gets the plain hydrostatic value from HWL.
                i = 0
                If MyW.RES.EL(0) <= HWL Then
                    MyW.WpresL(0, MyN) = (HWL - MyW.RES.EL(0)) * GW.g / convW
                    If ChangeMade = True And dir = -1 Then
                        If MyW.RES.EL(i) > ZTmp Then
                            MyW.WpresL(i, MyN) = 0.0
                        End If
                    End If

                End If
            Catch ex As Exception
                ' On an exception, the left pressures written so far stay, and the right face is
                ' still computed.
                MsgBox(ex.ToString, MsgBoxStyle.Critical, "ERROR: Simple flow calculation pressures on left")
            End Try
            Try
                ' flow net on right
                iTmp = 1
                HW1 = HWR
                If HWR >= HWL Then DhSign = -1 Else DhSign = 1

                ' Mirrors the left loop with HWR, the right ground Y and the right boring's
                ' permeabilities.
                For i = 1 To MyW.nd
                    Do While iTmp + 1 <= NplyR AndAlso MyW.RES.EL(i) < MyBR.MyLayers(iTmp + 1).EL
                        iTmp = iTmp + 1
                    Loop
                    If iTmp > NplyR Then iTmp = NplyR
                    If HWR <= MyW.RES.EL(i) Then
                        MyW.WpresR(i, MyN) = 0.0
                    End If
                    If MyW.RES.EL(i) >= ElWall Then
                        If MyW.RES.EL(i) < Y Then
                            If HWR > MyW.RES.EL(i) Then
                                HW1 = HW1 + DhSign * Qtot * (Math.Min(MyW.RES.EL(i - 1), HWR) - MyW.RES.EL(i)) / MySoils(MyBR.MyLayers(iTmp).LayerIndx).Kz
                                hp = HW1 - MyW.RES.EL(i)
                                MyW.WpresR(i, MyN) = hp * GW.g / convW
                            End If
                        ElseIf MyW.RES.EL(i) <= HWR Then
                            hp = HWR - MyW.RES.EL(i)
                            MyW.WpresR(i, MyN) = hp * GW.g / convW
                        End If
                    Else
                        MyW.WpresR(i, MyN) = 0.0
                    End If
                    ' With the left ground higher (dir=1), right pressures above the right ground
                    ' are removed.
                    If ChangeMade = True And dir = 1 Then
                        If MyW.RES.EL(i) > Y Then
                            MyW.WpresR(i, MyN) = 0.0
                        End If
                    End If
                Next
                i = 0
                If MyW.RES.EL(0) <= HWR Then
                    MyW.WpresR(0, MyN) = (HWR - MyW.RES.EL(0)) * GW.g / convW
                    If ChangeMade = True And dir = 1 Then
                        If MyW.RES.EL(i) > Y Then
                            MyW.WpresR(i, MyN) = 0.0
                        End If
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical, "ERROR: Simple flow calculation pressures on right")
            End Try
        End If

        ' Every path that reaches here, including the no-flow branch, ends with negative pressures
        ' clipped to zero.
        Water_DoNotAllowNeg(MyW, MyN)

    End Sub
    ''' <summary>
    ''' Clamps both faces at stage MyN to zero or above for every node in RES.EL. MyN is passed
    ''' ByRef but never changed.
    ''' </summary>
    Public Sub Water_DoNotAllowNeg(ByRef MyW As WallResults, ByRef MyN As Integer)
        Dim i As Integer
        For i = 0 To MyW.RES.EL.GetUpperBound(0)
            MyW.WpresL(i, MyN) = Math.Max(MyW.WpresL(i, MyN), 0)
            MyW.WpresR(i, MyN) = Math.Max(MyW.WpresR(i, MyN), 0)
        Next
    End Sub

    ''' <summary>
    ''' Called after the arrays exist or may be created, since Water_Hydrostatic runs first and
    ''' sizes them. The test levels are the raw Z and Zexc, not the custom or lined levels
    ''' Water_Hydrostatic may use.
    ''' </summary>
    Public Sub Water_Balanced1D(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef DS As DesignSection, ByRef MyScratch As ScratchWriter)
        ' computes hydrostatic water pressures, and if the water levels differ on both sides a linear transition
        ' of water pressure is applied down to the wall bottom, where the pressure is the average of both sides
        Dim HWleft As Double, HWRight As Double
        Dim y1 As Double, y2 As Double
        Dim iPerm As Integer
        Dim ilow As Integer, ihigh As Integer
        Dim Iexc As Integer
        Dim i As Integer

        HWleft = MyGWT.Z
        HWRight = MyGWT.Zexc

        Call Water_Hydrostatic(MyN, MyW, MyST, MyGWT, DS, MyScratch)

        ' Equal levels, or both at or below the tip, leave the hydrostatic result unchanged.
        If (HWleft <= MyST.WallBottomActive And HWRight <= MyST.WallBottomActive) Then Exit Sub
        If HWleft = HWRight Then Exit Sub ' nothing to do

        ' Starting nodes are taken at each side's level, clamped between the wall tip and that
        ' side's ground.
        iPerm = Find_iAtEL(MyW, MyST.WallBottomActive) ' gives element at wall bottom
        ilow = Find_iAtEL(MyW, System.Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, System.Math.Max(HWleft, MyST.WallBottomActive)))
        ihigh = Find_iAtEL(MyW, System.Math.Min(MyST.SurfaceR(0).Y, System.Math.Max(HWRight, MyST.WallBottomActive)))
        y1 = MyW.WpresL(ilow, MyN)
        y2 = MyW.WpresR(ihigh, MyN)

        Dim WaterPressureConstant As Double
        ' Target pressure at the tip is the mean of the two hydrostatic values there. Example:
        ' left 50, right 10 gives 30.
        WaterPressureConstant = 0.5 * (MyW.WpresL(iPerm, MyN) + MyW.WpresR(iPerm, MyN))

        ' find excavation element
        Iexc = Find_iExc(MyW, MyST)
        ' A transition never starts above the node returned by Find_iExc.
        ilow = System.Math.Max(ilow, Iexc)
        ihigh = System.Math.Max(ihigh, Iexc)

        ' The higher-water side starts no higher than the other side's start node.
        If HWleft > HWRight Then
            ilow = System.Math.Max(ilow, ihigh)
        ElseIf HWleft < HWRight Then
            ihigh = System.Math.Max(ilow, ihigh)
        End If

        Dim grad As Double

        ' Linear blend from the start node's pressure to the tip mean. Example: 0 at elevation 5,
        ' tip 0, mean 20 gives grad 4, so 12 at elevation 2.
        If (ilow < iPerm) Then
            grad = (WaterPressureConstant - MyW.WpresL(ilow, MyN)) / (MyW.RES.EL(ilow) - MyST.WallBottomActive)
            For i = ilow + 1 To iPerm
                MyW.WpresL(i, MyN) = MyW.WpresL(ilow, MyN) + grad * (MyW.RES.EL(ilow) - MyW.RES.EL(i))
            Next i
        End If

        ' Same blend on the right face, from ihigh down to the tip node.
        If (ihigh < iPerm) Then
            grad = (WaterPressureConstant - MyW.WpresR(ihigh, MyN)) / (MyW.RES.EL(ihigh) - MyST.WallBottomActive)
            For i = ihigh + 1 To iPerm
                MyW.WpresR(i, MyN) = MyW.WpresR(ihigh, MyN) + grad * (MyW.RES.EL(ihigh) - MyW.RES.EL(i))
            Next i
        End If

    End Sub

End Module

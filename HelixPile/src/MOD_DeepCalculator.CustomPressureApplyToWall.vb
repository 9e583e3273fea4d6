Imports HelixPile.MODarch
Imports HelixPile.ModMain
Imports DeepEx
Imports DeepEx2
Imports System.Math

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Builds a passive envelope that starts at PressureStart, DepthToStart below the excavation
    ''' surface on the resisting side. It grows linearly with depth, using PassiveSlope above the
    ''' water table and PassiveSlopeBelowGWT below it, down to the deepest wall node. RS_Side &gt; 0
    ''' reads the right surface and any other value reads the left surface. With OptRecordXML set,
    ''' each step is also written to MyXML as equations.
    ''' </summary>
    Public Sub Resist_UserDefinedSlopeMethod(ByRef MyN As Integer, ByRef RS_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage,
                                            ByRef DS As MOD_DesignSection.DesignSection, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result)

        Dim iCounter As Integer
        Dim MyC As Double
        Dim MyE As Double
        Dim MyX As Double
        Dim HPresContained As New CustomPressureEnvelope
        If RS_Side > 0 Then
            MyE = ST.SurfaceR(0).Y
            MyX = ST.SurfaceR(0).X
        Else
            MyE = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            MyX = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
        End If
        Dim MyETop As Double = MyE - ST.RES_PassiveSlopeSettings.DepthToStart
        ' When the starting elevation is at or below the active wall bottom, there is nothing to
        ' apply and the springs are left as they were.
        If MyETop <= ST.WallBottomActive Then Exit Sub

        ' The water elevation is taken at the surface point's X, using the MyN entry of the first
        ' staging record.
        MyC = Water_EL(MyN, MyX, DS, 0, DS.Staging(0).S(MyN))

        ' iLast is the deepest node, and the envelope always ends at its elevation.
        Dim iLast As Integer = MyW.RES.EL.GetUpperBound(0)
        ' The envelope starts at PressureStart at the starting elevation and grows by the slope
        ' above water and then by the slope below water down to the bottom node.
        HPresContained.PT.Add(New Dpoint With {.Y = MyETop, .X = ST.RES_PassiveSlopeSettings.PressureStart})
        Dim PressPass(iLast) As Double
        Dim PressXPass(iLast) As Double
        If OptRecordXML Then
            MyXML.Add_SimpleText("Calculate passive pressures with user defined passive slope method.")
            MyXML.Add_SimpleEqual("P", "o", CStr(Math.Round(ST.RES_PassiveSlopeSettings.PressureStart, 4)), DS.ProjectInfo.UnitS & " assumed starting passive pressure at")
            MyXML.Add_SimpleEqual("D", "o", CStr(Math.Round(ST.RES_PassiveSlopeSettings.DepthToStart, 3)), DS.ProjectInfo.UnitL & " depth below excavation level.")
            MyXML.Add_OneParameterMergeTwoParameterFraction("Passive slope above water m", "1", CStr(Math.Round(ST.RES_PassiveSlopeSettings.PassiveSlope, 3)), "", "", DS.ProjectInfo.UnitF, "", DS.ProjectInfo.UnitL & "3", "", " ", " ")
            MyXML.Add_OneParameterMergeTwoParameterFraction("Passive slope below water m", "2", CStr(Math.Round(ST.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT, 3)), "", "", DS.ProjectInfo.UnitF, "", DS.ProjectInfo.UnitL & "3", "", " ", " ")
            MyXML.Add_SimpleEqual("EL", "exc", CStr(Math.Round(MyE, 3)) & DS.ProjectInfo.UnitL, " excavation elevation.")
            MyXML.Add_TwoParameterSubtract("EL", "o", "EL", "exc", "D", "o", CStr(Math.Round(MyETop, 3)) & DS.ProjectInfo.UnitL, " elevation for starting passive pressure.")
            MyXML.Add_SimpleEqual("EL", "water", CStr(Math.Round(MyC, 3)) & DS.ProjectInfo.UnitL, " water table elevation.")
        End If

        ' The case is chosen by water elevation MyC, using strict bounds. Example: PressureStart
        ' 0, start 10, water 6, bottom 0, slopes 2 and 1 give points (10,0), (6,8) and (0,14).
        ' Water exactly at the bottom falls to the last branch, which uses the above-water slope
        ' over the whole depth.
        If MyC > MyW.RES.EL(iLast) And MyC < MyETop Then
            'Water table is between El top and El bottom 
            HPresContained.PT.Add(New Dpoint With {.Y = MyC, .X = HPresContained.P(0) + (MyETop - MyC) * ST.RES_PassiveSlopeSettings.PassiveSlope})
            HPresContained.PT.Add(New Dpoint With {.Y = MyW.RES.EL(iLast), .X = HPresContained.P(1) + (MyC - MyW.RES.EL(iLast)) * ST.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT})
            If OptRecordXML Then
                MyXML.Add_SimpleText("Water table is between starting passive pressure elevation and wall bottom.")

                MyXML.Add_TwoParameterSubtract("d", "1", "EL", "o", "EL", "water", CStr(Math.Round(MyETop - MyC, 3)), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterMerge("P", "w.El(" & CStr(Math.Round(MyC, 3)) & ")", "P", "o", "",
                                                   "+", "", "d", "1", "", "", "m", "1", "", "", CStr(Math.Round(HPresContained.P(1), 4)), DS.ProjectInfo.UnitS & ", passive pressure at water El.")

                MyXML.Add_SimpleEqual("EL", "bottom", CStr(Math.Round(MyW.RES.EL(iLast), 3)), DS.ProjectInfo.UnitL)
                MyXML.Add_TwoParameterSubtract("d", "2", "EL", "water", "EL", "bottom", CStr(Math.Round(MyC - MyW.RES.EL(iLast), 3)), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterMerge("P", "w.El(" & CStr(Math.Round(MyW.RES.EL(iLast), 3)) & ")", "P", "w.El(" & CStr(Math.Round(MyC, 3)) & ")", "",
                                              "+", "", "d", "2", "", "", "m", "2", "", "", CStr(Math.Round(HPresContained.P(2), 4)), DS.ProjectInfo.UnitS & ", passive pressure at bottom El.")
            End If
        ElseIf MyC >= MyETop Then
            ' With water at or above the start, the whole depth is submerged and only the
            ' below-water slope is used. For example, start 10, bottom 0 and slope 1 give a bottom
            ' pressure of PressureStart + 10.
            HPresContained.PT.Add(New Dpoint With {.Y = MyW.RES.EL(iLast), .X = HPresContained.P(0) + (MyETop - MyW.RES.EL(iLast)) * ST.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT})

            If OptRecordXML Then
                MyXML.Add_SimpleText("Water table is at or above starting passive pressure elevation.")

                MyXML.Add_SimpleEqual("EL", "bottom", CStr(Math.Round(MyW.RES.EL(iLast), 3)), DS.ProjectInfo.UnitL)
                MyXML.Add_TwoParameterSubtract("d", "2", "EL", "o", "EL", "bottom", CStr(Math.Round(MyETop - MyW.RES.EL(iLast), 3)), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterMerge("P", "w.El(" & CStr(Math.Round(MyW.RES.EL(iLast), 3)) & ")", "P", "o", "",
                                                  "+", "", "d", "2", "", "", "m", "2", "", "", CStr(Math.Round(HPresContained.P(1), 4)), DS.ProjectInfo.UnitS & ", passive pressure at bottom El.")
            End If

        Else
            'Water table is below wall bottom
            HPresContained.PT.Add(New Dpoint With {.Y = MyW.RES.EL(iLast), .X = HPresContained.P(0) + (MyETop - MyW.RES.EL(iLast)) * ST.RES_PassiveSlopeSettings.PassiveSlope})
            If OptRecordXML Then
                MyXML.Add_SimpleText("Water table is at or below bottom elevation.")

                MyXML.Add_SimpleEqual("EL", "bottom", CStr(Math.Round(MyW.RES.EL(iLast), 3)), DS.ProjectInfo.UnitL)
                MyXML.Add_TwoParameterSubtract("d", "1", "EL", "o", "EL", "bottom", CStr(Math.Round(MyETop - MyW.RES.EL(iLast), 3)), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterMerge("P", "w.El(" & CStr(Math.Round(MyC, 3)) & ")", "P", "o", "",
                                                  "+", "", "d", "1", "", "", "m", "1", "", "", CStr(Math.Round(HPresContained.P(1), 4)), DS.ProjectInfo.UnitS & ", passive pressure at bottom El.")
            End If


        End If

        Dim piCount As Integer = HPresContained.PT.Count - 1
        ' iCounter is the node at the starting elevation. It is clamped to 0 so a negative result
        ' from Find_iAtEL cannot be used as an index.
        iCounter = Find_iAtEL(MyW, MyETop)
        iCounter = Max(iCounter, 0)

        'Apply Passive Pressure 
        CustomPressure_ApplyToWall(MyN, RS_Side, MyW, HPresContained)

        ' After the envelope is applied, the I-side resistance at the start node is forced to zero
        ' so pressure begins just below it. If the start node was not found, node 0 is cleared
        ' instead.
        If RS_Side > 0 Then
            MyW.SpRI(iCounter).R(MyN) = 0.0#
        Else
            MyW.SpLI(iCounter).R(MyN) = 0.0#
        End If


    End Sub

    Public Sub CustomPressure_ApplyToWall(ByRef MyN As Integer, ByRef RS_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef PRESS As CustomPressureEnvelope)
        Dim iNodes As Integer = MyW.Nd
        Dim iCurve As Integer
        Dim m As Double
        Dim myP As Double
        Dim PressPass(iNodes) As Double
        Dim PressXPass(iNodes) As Double

        ' iCurve is the number of segments. An empty envelope gives -1, skips both branches and
        ' writes zeros to every node.
        iCurve = PRESS.PT.Count - 1

        If iCurve > 0 Then
            Dim iSTART As Integer
            'Apply Passive Pressure 
            For i = 0 To iCurve - 1
                ' Only segments that go downward are interpolated, and a rising segment is
                ' skipped. Nodes are taken as ordered from the top down, since the scan stops at
                ' the first node below the segment. A node exactly on a shared point is written by
                ' both segments, and the later segment's value stands.
                If PRESS.Y(i + 1) < PRESS.Y(i) Then
                    Try
                        ' Example: a segment from Y 10 to 6 with P from 0 to 8 gives m = 8 / -4 =
                        ' -2, so a node at EL 8 gets 0 + (-2)(8 - 10) = 4.
                        m = (PRESS.P(i + 1) - PRESS.P(i)) / (PRESS.Y(i + 1) - PRESS.Y(i))
                    Catch ex As Exception

                    End Try
                    For ii = 0 To MyW.Nd
                        If MyW.RES.EL(ii) <= PRESS.Y(i) And MyW.RES.EL(ii) >= PRESS.Y(i + 1) Then
                            myP = PRESS.P(i) + m * (MyW.RES.EL(ii) - PRESS.Y(i))
                            PressPass(ii) = myP
                            PressXPass(ii) = myP
                        End If
                        If MyW.RES.EL(ii) < PRESS.Y(i + 1) Then Exit For
                    Next
                ElseIf PRESS.Y(i) = PRESS.Y(i + 1) Then
                    For ii = 0 To MyW.Nd - 1
                        If PRESS.Y(i) <= MyW.RES.EL(ii) And PRESS.Y(i) > MyW.RES.EL(ii + 1) Then
                            PressPass(ii) = PRESS.P(i)
                            PressXPass(ii) = PRESS.P(i + 1)
                        End If
                    Next
                End If
            Next
            iSTART = Find_iAtEL(MyW, PRESS.Y(0))
            If iSTART >= 0 Then
                PressPass(iSTART) = 0
            End If
        ElseIf iCurve = 0 Then
            myP = PRESS.P(0)
            For ii = 0 To MyW.Nd
                If MyW.RES.EL(ii) < PRESS.Y(0) Then
                    PressPass(ii) = myP
                    PressXPass(ii) = myP
                End If
                If MyW.RES.EL(ii) = PRESS.Y(0) Then
                    PressPass(ii) = 0.0#
                    PressXPass(ii) = myP
                End If
            Next
        End If
        ' The last node's J value is always zero, whatever the envelope gives there.
        PressXPass(MyW.Nd) = 0.0#

        If RS_Side = -1 Then
            For ii = 0 To MyW.Nd
                MyW.SpLI(ii).R(MyN) = PressPass(ii)
                MyW.SpLJ(ii).R(MyN) = PressXPass(ii)
            Next
        ElseIf RS_Side = 1 Then
            For ii = 0 To MyW.Nd
                MyW.SpRI(ii).R(MyN) = PressPass(ii)
                MyW.SpRJ(ii).R(MyN) = PressXPass(ii)
            Next
        End If
    End Sub
    Public Sub CustomPressure_ApplyToWall(ByRef MyN As Integer, ByRef RS_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef PRESS As CustomPressureEnvelope, iSTART As Integer)
        Dim iNodes As Integer = MyW.Nd
        Dim iCurve As Integer
        Dim m As Double
        Dim myP As Double
        Dim PressPass(iNodes) As Double
        Dim PressXPass(iNodes) As Double

        iCurve = PRESS.PT.Count - 1

        If iCurve > 0 Then
            Dim iTop As Integer
            'Apply Passive Pressure 
            For i = 0 To iCurve - 1
                If PRESS.Y(i + 1) < PRESS.Y(i) Then
                    Try
                        m = (PRESS.P(i + 1) - PRESS.P(i)) / (PRESS.Y(i + 1) - PRESS.Y(i))
                    Catch ex As Exception

                    End Try
                    For ii = 0 To MyW.Nd
                        If MyW.RES.EL(ii) <= PRESS.Y(i) And MyW.RES.EL(ii) >= PRESS.Y(i + 1) Then
                            myP = PRESS.P(i) + m * (MyW.RES.EL(ii) - PRESS.Y(i))
                            PressPass(ii) = myP
                            PressXPass(ii) = myP
                        End If
                        If MyW.RES.EL(ii) < PRESS.Y(i + 1) Then Exit For
                    Next
                ElseIf PRESS.Y(i) = PRESS.Y(i + 1) Then
                    For ii = 0 To MyW.Nd - 1
                        If PRESS.Y(i) <= MyW.RES.EL(ii) And PRESS.Y(i) > MyW.RES.EL(ii + 1) Then
                            PressPass(ii) = PRESS.P(i)
                            PressXPass(ii) = PRESS.P(i + 1)
                        End If
                    Next
                End If
            Next
            iTop = Find_iAtEL(MyW, PRESS.Y(0))
            If iTop >= 0 Then
                PressPass(iTop) = 0
            End If
        ElseIf iCurve = 0 Then
            myP = PRESS.P(0)
            For ii = 0 To MyW.Nd
                If MyW.RES.EL(ii) < PRESS.Y(0) Then
                    PressPass(ii) = myP
                    PressXPass(ii) = myP
                End If
                If MyW.RES.EL(ii) = PRESS.Y(0) Then
                    PressPass(ii) = 0.0#
                    PressXPass(ii) = myP
                End If
            Next
        End If
        PressXPass(MyW.Nd) = 0.0#

        If RS_Side = -1 Then
            For ii = iSTART To MyW.Nd
                If ii > iSTART Then
                    MyW.SpLI(ii).R(MyN) = PressPass(ii)
                End If
                MyW.SpLJ(ii).R(MyN) = PressXPass(ii)
            Next
        ElseIf RS_Side = 1 Then
            For ii = iSTART To MyW.Nd
                If ii > iSTART Then
                    MyW.SpRI(ii).R(MyN) = PressPass(ii)
                End If
                MyW.SpRJ(ii).R(MyN) = PressXPass(ii)
            Next
        End If
    End Sub
    Public Sub CustomPressure_ApplyToWall(ByRef MyN As Integer, ByRef RS_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef PRESS As CustomPressureEnvelope, iSTART As Integer, ByRef iFinish As Integer)
        Dim iNodes As Integer = MyW.Nd
        Dim iCurve As Integer
        Dim m As Double
        Dim myP As Double
        Dim PressPass(iNodes) As Double
        Dim PressXPass(iNodes) As Double

        iCurve = PRESS.PT.Count - 1

        If iCurve > 0 Then
            Dim iTop As Integer
            'Apply Passive Pressure 
            For i = 0 To iCurve - 1
                If PRESS.Y(i + 1) < PRESS.Y(i) Then
                    Try
                        m = (PRESS.P(i + 1) - PRESS.P(i)) / (PRESS.Y(i + 1) - PRESS.Y(i))
                    Catch ex As Exception

                    End Try
                    For ii = 0 To MyW.Nd
                        If MyW.RES.EL(ii) <= PRESS.Y(i) And MyW.RES.EL(ii) >= PRESS.Y(i + 1) Then
                            myP = PRESS.P(i) + m * (MyW.RES.EL(ii) - PRESS.Y(i))
                            PressPass(ii) = myP
                            PressXPass(ii) = myP
                        End If
                        If MyW.RES.EL(ii) < PRESS.Y(i + 1) Then Exit For
                    Next
                ElseIf PRESS.Y(i) = PRESS.Y(i + 1) Then
                    For ii = 0 To MyW.Nd - 1
                        If PRESS.Y(i) <= MyW.RES.EL(ii) And PRESS.Y(i) > MyW.RES.EL(ii + 1) Then
                            PressPass(ii) = PRESS.P(i)
                            PressXPass(ii) = PRESS.P(i + 1)
                        End If
                    Next
                End If
            Next
            iTop = Find_iAtEL(MyW, PRESS.Y(0))
            If iTop >= 0 Then
                PressPass(iTop) = 0
            End If
        ElseIf iCurve = 0 Then
            myP = PRESS.P(0)
            For ii = 0 To MyW.Nd
                If MyW.RES.EL(ii) < PRESS.Y(0) Then
                    PressPass(ii) = myP
                    PressXPass(ii) = myP
                End If
                If MyW.RES.EL(ii) = PRESS.Y(0) Then
                    PressPass(ii) = 0.0#
                    PressXPass(ii) = myP
                End If
            Next
        End If
        PressXPass(MyW.Nd) = 0.0#

        If RS_Side = -1 Then
            For ii = iSTART To iFinish - 1
                If ii > iSTART Then
                    MyW.SpLI(ii).R(MyN) = PressPass(ii)
                End If
                MyW.SpLJ(ii).R(MyN) = PressXPass(ii)
            Next
            MyW.SpLI(iFinish).R(MyN) = PressPass(iFinish)
        ElseIf RS_Side = 1 Then
            For ii = iSTART To iFinish - 1
                If ii > iSTART Then
                    MyW.SpRI(ii).R(MyN) = PressPass(ii)
                End If
                MyW.SpRJ(ii).R(MyN) = PressXPass(ii)
            Next
            MyW.SpRI(iFinish).R(MyN) = PressPass(iFinish)
        End If
    End Sub
    ''' <summary>
    ''' Returns the wall friction, which is zero when useWallFR is off or DFrictionType is not 0, 1
    ''' or 2. Type 1 takes DFRP percent of FR, so DFRP 50 and FR 0.5 give 0.25, and type 2 converts
    ''' DFR from degrees to radians. OptUseActiveDELTA overrides the type and uses the active-delta
    ''' routine instead.
    ''' </summary>
    Public Function Return_WallFriction(ByRef FR As Double, ByRef MyW As MOD_WallResults.WallInstance, ByRef B As Double, ByRef tempHF As Double, ByRef useWallFR As Boolean, ByRef OptUseActiveDELTA As Boolean) As Double
        Dim WallFriction As Double
        If useWallFR Then
            If OptUseActiveDELTA Then
                WallFriction = Return_ActiveWallFrictionDeltaRAD(MyW, FR)
            Else
                Select Case MyW.DFrictionType
                    Case 0
                        WallFriction = 0.0#
                    Case 1
                        WallFriction = MyW.DFRP * FR / 100.0#
                    Case 2
                        WallFriction = MyW.DFR * Math.PI / 180
                End Select
            End If

            ' tempHF is a second output through ByRef. It is set only when friction is used;
            ' otherwise the caller's value is left untouched.
            tempHF = Sin(B - WallFriction)
        Else
            WallFriction = 0.0#
        End If
        Return WallFriction
    End Function
    ''' <summary>
    ''' Zeroes resisting spring R values in a clay band just below the surface on the side opposite
    ''' DR_Side. DR_Side -1 uses the right surface and right springs, and 1 uses the left surface
    ''' and left springs. Any other value only prepares the boring.
    ''' </summary>
    Public Sub Resist_ShMIN_Clays(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByVal DR_Side As Integer, ByRef ST As MOD_StageClass.Stage,
                                ByVal MyB1 As MOD_BoringClass.Boring, ByVal CheckAboveSubgrade As Boolean, ByRef MySoils As List(Of MODsoils.Soil),
                                ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean,
                                ByRef Wsec As MOD_Walls.Wall, ByRef Winst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim i As Integer
        Dim MyE As Double
        Dim MyS As MODsoils.Soil
        Dim tBoring As New MOD_BoringClass.Boring(False, False)
        ' Soil lookups use a copy of MyB1. In custom line mode, the copy is filled with an
        ' equivalent boring generated at the wall X (DR_Side <= 0) or at the right surface's first
        ' X.
        MyB1.CopyTo(tBoring, False, False)
        If UseCustomLineMode Then
            'Generate Equivalent Boring
            If DR_Side <= 0 Then
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.X, DS, tBoring, MySoils, P3)
            Else
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, ST.SurfaceR(0).X, DS, tBoring, MySoils, P3)
            End If
        End If

        If DR_Side = -1 Then
            MyE = ST.SurfaceR(0).Y
            ' Applies only for WallType 0 with SP_ClaysIgnore set. The band runs from MyE down to
            ' MyE - SP_ClaysM * Sact, top inclusive and bottom exclusive. For example, MyE 10,
            ' SP_ClaysM 2 and Sact 1.5 cover nodes with 7 < EL <= 10.
            If Wsec.WallType = 0 And Wsec.SP_ClaysIgnore Then
                For i = 0 To MyW.SpLI.GetUpperBound(0)
                    If MyW.RES.EL(i) <= MyE And MyW.RES.EL(i) > MyE - Wsec.SP_ClaysM * MyW.Sact Then
                        MyS = SoilAt_XYZ(MyN, MyW.RES.X, MyW.RES.EL(i), ST, tBoring, Winst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0.0#)
                        ' Springs in SoilType 1 soil are zeroed when UndrainedAnalysis is 1, or
                        ' when it is 2 and the soil is flagged undrained. Other modes leave the
                        ' springs unchanged.
                        If MyS.SoilType = 1 Then
                            If ST.UndrainedAnalysis = 1 Then
                                MyW.SpRI(i).R(MyN) = 0.0#
                                MyW.SpRJ(i).R(MyN) = 0.0#
                            ElseIf MyS.IsUndrained And ST.UndrainedAnalysis = 2 Then
                                MyW.SpRI(i).R(MyN) = 0.0#
                                MyW.SpRJ(i).R(MyN) = 0.0#
                            End If
                        End If
                    End If
                Next
            End If
        ElseIf DR_Side = 1 Then
            MyE = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            If Wsec.WallType = 0 And Wsec.SP_ClaysIgnore Then
                For i = 0 To MyW.SpLI.GetUpperBound(0)
                    If MyW.RES.EL(i) <= MyE And MyW.RES.EL(i) > MyE - Wsec.SP_ClaysM * MyW.Sact Then
                        MyS = SoilAt_XYZ(MyN, MyW.RES.X, MyW.RES.EL(i), ST, tBoring, Winst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0.0#)
                        If MyS.SoilType = 1 Then
                            If ST.UndrainedAnalysis = 1 Then
                                MyW.SpLI(i).R(MyN) = 0.0#
                                MyW.SpLJ(i).R(MyN) = 0.0#
                            ElseIf MyS.IsUndrained And ST.UndrainedAnalysis = 2 Then
                                MyW.SpLI(i).R(MyN) = 0.0#
                                MyW.SpLJ(i).R(MyN) = 0.0#
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Caps both the Sp and R values of active springs on one side at MaxPress, leaving inactive
    ''' springs untouched. Min only lowers values: R 120 with MaxPress 100 becomes 100, while R 80
    ''' stays 80. The left side loops 0..Nd and the right side loops to the upper bound of SpRI.
    ''' MySide values other than -1 and 1 change nothing.
    ''' </summary>
    Public Sub Resist_LimitMaxPressure(MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, MySide As Integer, MaxPress As Double)
        Dim i As Integer
        If MySide = -1 Then 'Left Side 
            For i = 0 To MyW.Nd
                If MyW.SpLI(i).IsActive(MyN) Then
                    MyW.SpLI(i).Sp(MyN) = Min(MyW.SpLI(i).Sp(MyN), MaxPress)
                    MyW.SpLI(i).R(MyN) = Min(MyW.SpLI(i).R(MyN), MaxPress)
                End If
                If MyW.SpLJ(i).IsActive(MyN) Then
                    MyW.SpLJ(i).Sp(MyN) = Min(MyW.SpLJ(i).Sp(MyN), MaxPress)
                    MyW.SpLJ(i).R(MyN) = Min(MyW.SpLJ(i).R(MyN), MaxPress)
                End If
            Next
        End If
        If MySide = 1 Then 'Right Side 
            For i = 0 To MyW.SpRI.GetUpperBound(0)
                If MyW.SpRI(i).IsActive(MyN) Then
                    MyW.SpRI(i).Sp(MyN) = Min(MyW.SpRI(i).Sp(MyN), MaxPress)
                    MyW.SpRI(i).R(MyN) = Min(MyW.SpRI(i).R(MyN), MaxPress)
                End If
                If MyW.SpRJ(i).IsActive(MyN) Then
                    MyW.SpRJ(i).Sp(MyN) = Min(MyW.SpRJ(i).Sp(MyN), MaxPress)
                    MyW.SpRJ(i).R(MyN) = Min(MyW.SpRJ(i).R(MyN), MaxPress)
                End If
            Next
        End If
    End Sub
End Module

' Finds how far below the excavation subgrade the soil is examined for basal stability, capped at
' the excavation depth, which is the height difference between the two ground surfaces at the
' wall. It first walks the wall's result nodes downward from the excavation node, collecting
' cohesion and friction values into parallel arrays y and z, and the node elevations into B. If
' the wall bottom is reached before that depth, it keeps stepping below the wall at the last node
' spacing, taking properties from the soil lookup. A soil of type 5 stops the search. Steps can be
' logged to the XML result.
Imports MathNet.Numerics.RootFinding
Imports MathNet.Numerics.Integration
Imports MathNet.Numerics
Partial Module MOD_BasalFS
    ''' <summary>
    ''' Returns the examined depth below subgrade. It is 0 when the surfaces are level, or when type
    ''' 5 soil sits right at the subgrade.
    ''' </summary>
    Public Function Calculate_Dbase(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, MyB As MOD_BoringClass.Boring, ByRef ST As MOD_StageClass.Stage, ByRef STF As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Windex As Integer) As Double
        Dim v As Integer
        Dim Nlayer As Integer = -1
        Dim y() As Double
        Dim B() As Double
        Dim z() As Double
        Dim mys As MODsoils.Soil
        Dim ymin As Double
        Dim ymax As Double
        Dim tempH As Double
        Dim cdat As Integer
        Dim tempV2 As Double
        Dim Dbase As Double
        Dim H As Double
        Dim dxbase As Double
        Dim ZwL As Double, ZwR As Double

        ' In custom line mode, the boring is rebuilt at the wall's x before any soil lookups so
        ' that those lookups see the layers at this section.
        If UseCustomLineMode = True Then
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x, DS, MyB, MySoils, P3)
        End If


        ST.GetLeftRightWaterElev(ZwL, ZwR, MyW.RES.x)



        ' The last point of the left surface and the first point of the right surface are the two
        ' ground levels meeting at the wall.
        cdat = ST.SurfaceL.GetUpperBound(0)
        ymax = Math.Max(ST.SurfaceL(cdat).Y, ST.SurfaceR(0).Y)
        ymin = Math.Min(ST.SurfaceL(cdat).Y, ST.SurfaceR(0).Y)
        dxbase = ymax - ymin

        Dim tempS As New MODsoils.Soil(False)

        ST.GetLeftRightWaterElev(ZwL, ZwR, MyW.RES.x)

        cdat = ST.SurfaceL.GetUpperBound(0)
        ymax = Math.Max(ST.SurfaceL(cdat).Y, ST.SurfaceR(0).Y)
        ymin = Math.Min(ST.SurfaceL(cdat).Y, ST.SurfaceR(0).Y)
        dxbase = ymax - ymin

        ' Level surfaces give a zero depth, and the whole search is skipped.
        If dxbase > 0 Then

            Dim sign As Integer

            ' sign is -1 when the left side is higher and +1 when the right side is higher. It
            ' chooses which side's spring data, or which x for the soil lookup, is used below.
            If ST.SurfaceL(cdat).Y > ST.SurfaceR(0).Y Then
                sign = -1
            ElseIf ST.SurfaceL(cdat).Y < ST.SurfaceR(0).Y Then
                sign = 1
            End If
            If OptRecordXML = True Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Evaluate basal stability for stage " & ST.Name)
                MyXML.Add_SimpleEqual("H", "exc", Math.Round(dxbase, 3), MyI.UnitL & " excavation depth.")
                MyXML.Add_SimpleText("Examine soil layers from excavation subgrade to botom of wall, but limit to Hexc below.")
            End If

            ' With no soil zones, one side's spring values are used. With zones, both sides are
            ' averaged.
            If DS.SoilZones.Count = 0 Then
                For v = MyW.RES.iExc(MyN) To MyW.Nd

                    ' tempH is the depth of node v below the excavation node, so it starts at 0.
                    tempH = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(v)
                    mys = ModMain.SoilAt_XYZ(MyN, MyW.RES.x, MyW.RES.EL(v), ST, MyB, DS.Staging(Windex).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                    If mys.SoilType <> 5 Then
                        Nlayer = Nlayer + 1
                        ReDim Preserve y(Nlayer)
                        ReDim Preserve z(Nlayer)
                        ReDim Preserve B(Nlayer)
                        If sign <= 0 Then
                            y(Nlayer) = MyW.SpLI(v).c(MyN)
                            z(Nlayer) = MyW.SpLI(v).Fr(MyN)
                        Else
                            y(Nlayer) = MyW.SpRI(v).c(MyN)
                            z(Nlayer) = MyW.SpRI(v).Fr(MyN)
                        End If
                        B(Nlayer) = MyW.RES.EL(v)
                    Else
                        'rock layer encountered before max basal distance
                        'quit here for now
                        If tempH = 0 AndAlso y Is Nothing Then
                            ' Type 5 soil at the subgrade itself, with nothing collected yet,
                            ' means basal stability is not checked, and the log records a factor
                            ' of 1000.
                            If OptRecordXML = True Then
                                MyXML.Add_SimpleEqual("Rock layer encountered at excavation subgrade, FS", "basal", "1000", " basal stability not applicable.")
                            End If
                            Return Dbase
                        End If
                        Exit For
                    End If
                    ' The node walk ends once the excavation depth is reached.
                    If tempH >= dxbase Then Exit For
                Next v
            Else
                For v = MyW.RES.iExc(MyN) To MyW.Nd
                    tempH = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(v)

                    If sign <= 0 Then
                        mys = ModMain.SoilAt_XYZ(MyN, MyW.RES.x, MyW.RES.EL(v), ST, MyB, DS.Staging(Windex).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                    Else
                        ' When the right side is higher, the soil is looked up at the right
                        ' surface's first x instead of the wall x.
                        mys = ModMain.SoilAt_XYZ(MyN, ST.SurfaceR(0).X, MyW.RES.EL(v), ST, MyB, DS.Staging(Windex).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                    End If
                    If mys.SoilType <> 5 Then
                        Nlayer = Nlayer + 1
                        ReDim Preserve y(Nlayer)
                        ReDim Preserve z(Nlayer)
                        ReDim Preserve B(Nlayer)
                        y(Nlayer) = 0.5 * (MyW.SpLI(v).c(MyN) + MyW.SpRI(v).c(MyN))
                        z(Nlayer) = 0.5 * (MyW.SpLI(v).Fr(MyN) + MyW.SpRI(v).Fr(MyN))
                    Else
                        'rock layer encountered before max basal distance
                        'quit here for now
                        If tempH = 0 AndAlso y Is Nothing Then
                            If OptRecordXML = True Then
                                MyXML.Add_SimpleEqual("Rock layer encountered at excavation subgrade, FS", "basal", "1000", " basal stability not applicable.")
                            End If
                            Return Dbase
                        End If
                        Exit For
                    End If
                    If tempH >= dxbase Then Exit For
                Next v
            End If

            ' If the node walk stopped early, this depth is final unless the extension below runs.
            Dbase = tempH

            If tempH < dxbase Then
                If OptRecordXML = True Then
                    MyXML.Add_SimpleText("Investigate soils for basal stability within H below the excavation subgrade:")

                End If

                ' Extension step equals the spacing of the last two wall nodes, rounded. A
                ' non-positive spacing would never advance, so the function returns instead.
                H = MyW.RES.EL(MyW.Nd - 1) - MyW.RES.EL(MyW.Nd)
                H = Math.Round(H, 5)

                Do Until tempH >= dxbase
                    If H <= 0 Then Return Dbase
                    tempH += H
                    ' Elevation of the probe point: top node elevation minus excavation depth
                    ' minus accumulated depth.
                    tempV2 = MyW.RES.EL(0) - dxbase - tempH
                    mys = ModMain.SoilAt_XYZ(MyN, MyW.RES.x, tempV2, ST, MyB, DS.Staging(Windex).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)

                    If mys.SoilType <> 5 Then
                        Nlayer = Nlayer + 1
                        ReDim Preserve y(Nlayer)
                        ReDim Preserve z(Nlayer)
                        ReDim Preserve B(Nlayer)
                        ' Cohesion is divided by 1000 for unit system 1 and scaled by convC for
                        ' higher systems. Friction is converted from degrees to radians.
                        Select Case MyI.UnitSystem
                            Case 1
                                y(Nlayer) = mys.c / 1000
                            Case Is >= 2
                                y(Nlayer) = mys.c * MyI.convC
                        End Select
                        z(Nlayer) = mys.Fr * Math.PI / 180
                        B(Nlayer) = tempV2
                    Else
                        'rock layer encountered before max basal distance
                        'quit here for now
                        GoTo Label_10
                    End If
                Loop
                ' Removes the final overshoot. For example, with dxbase 5, a start at 3 and step
                ' 0.5, the loop exits at 5 and the depth becomes 4.5.
                tempH = tempH - H
            End If
Label_10:
            Dbase = tempH

        End If

        ' Equals 0 when dxbase is not positive.
        Return Dbase

    End Function


End Module

Option Strict Off
Option Explicit On
Imports GMap.NET
Imports netDxf
Imports netDxf.Entities
Imports Clipper2Lib
Partial Module MOD_ExtrudedStructure
    Partial Class ExtrudedStructure 'ΠΡΟΕΞΕΧΕΤΑΜΕΝΑ ΣΤΟΙΧΕΙΑ

        Public Function GenerateVertexList(ByRef nodes As List(Of MOD_NodeClass.NODE)) As List(Of ValriLix.sVector3)
            Dim MyL As New List(Of ValriLix.sVector3)
            For Each nd As MOD_NodeClass.NODE In nodes
                MyL.Add(NodeToVertex(nd))
            Next
            Return MyL
        End Function
        Public Function IsDetected(ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Boolean
            'this function checks whether a point is in the detaction path and does changes
            Dim LastDetect As Boolean = MyDetect.IsSelected
            Dim NewDetect As Boolean = MyDetect.IsDetected(MyX, MyY)
            ' ChangeHasOccured is only ever set to True, never reset here. A caller can therefore
            ' pass one flag through many structures and see whether any selection changed.
            If NewDetect <> LastDetect Then ChangeHasOccured = True
            MyDetect.IsSelected = NewDetect
            Return NewDetect
        End Function
        Public Shared Function DetectListAtPoint(ByRef MyX As Integer, ByRef MyY As Integer, ByRef L As List(Of ExtrudedStructure), ByRef ChangeHasOccured As Boolean) As List(Of Integer)
            Dim MyList As New List(Of Integer)
            Dim MyIndexer As Integer = -1
            ' Every structure is tested, with no early exit, so each one's IsSelected state is
            ' refreshed. The returned values are indices into L.
            For Each es As ExtrudedStructure In L
                MyIndexer += 1
                If es.IsDetected(MyX, MyY, ChangeHasOccured) Then MyList.Add(MyIndexer)

            Next
            Return MyList
        End Function
        Public Sub SetUniformSurchargesForNonWallTriangles(ByRef MyI As ProjectInformation)
            'set surcharges at all triangles
            Dim ToBaseEl As Double = BaseEL - BasementH
            For Each tri As MeshTriangle In Triangles
                If tri.TYPE = 0 Then
                    tri.SetUniformAreaSurcharge(VertProj, ToBaseEl)
                    ' qMax is shared by all structures and only grows here. SetQmax is the only
                    ' place that resets it.
                    qMax = Math.Max(qMax, tri.U.qZ(0))
                    ' Runs after SetUniformAreaSurcharge, so it overrides the depth that call
                    ' stored, and it must stay before the colouring call.
                    tri.U.Z(0) = BaseEL - BasementH  'for drawings the project depth must be every depth  at the base level and not ToBaseEL, otherwise surcharges are visible from a bigger distance
                    tri.SetUniformAreaSurchargeColorFromMaxLimit(MyI)
                End If
            Next
        End Sub
        Public Shared Sub SetQmax(ByRef L As List(Of ExtrudedStructure))
            ' Resets the colour scale, then takes the largest surcharge over every triangle of
            ' every structure, wall triangles included.
            qMax = 0
            For Each es As ExtrudedStructure In L
                For Each tri As MeshTriangle In es.Triangles
                    ' A triangle without a surcharge (U is Nothing) throws here. The exception is
                    ' swallowed, so that triangle adds nothing to qMax.
                    Try
                        qMax = Math.Max(qMax, tri.U.qZ(0))
                    Catch ex As Exception

                    End Try

                Next
            Next
        End Sub
        Public Shared Sub SetColoringAllTrianglesForAll(ByRef L As List(Of ExtrudedStructure), ByRef MyI As ProjectInformation)
            For Each es As ExtrudedStructure In L
                es.SetColoringAllTriangles(MyI)
            Next
        End Sub
        Public Sub SetColoringAllTriangles(ByRef MyI As ProjectInformation)
            For Each tri As MeshTriangle In Triangles
                If tri.TYPE = 0 Then
                    If tri.U IsNot Nothing Then tri.SetUniformAreaSurchargeColorFromMaxLimit(MyI)
                End If
            Next
        End Sub
        Public Sub SetAverageLocationAndRadius()
            ' With no walls, AveLocation and Radius keep whatever values they already had.
            If Walls.Count = 0 Then Exit Sub
            Dim TotalBarea As Double = 0
            AveLocation.X = 0
            AveLocation.Y = 0
            For Each wall As ExtrudedWall In Walls
                Dim Barea As Double = wall.Foot.Bx * wall.Foot.By
                TotalBarea += Barea
                AveLocation.X += wall.Foot.x * Barea
                AveLocation.Y += wall.Foot.y * Barea
            Next
            ' Centre is the footing-area-weighted mean of footing centres. For example, areas 2
            ' and 6 at x=0 and x=4 give X = (0*2 + 4*6)/8 = 3. If every footing has Bx*By = 0,
            ' TotalBarea is zero and the centre becomes NaN.
            AveLocation.X *= (1 / TotalBarea)
            AveLocation.Y *= (1 / TotalBarea)
            ' Radius is the largest distance from the centre to any footing centre or footing plan
            ' node. The circle then encloses every footing outline, and the section-intersection
            ' tests depend on that.
            Radius = 0
            Dim PlanNodesList As List(Of Node3D)
            For Each wall As ExtrudedWall In Walls

                Radius = Math.Max(Radius, Math.Sqrt((AveLocation.X - wall.Foot.x) ^ 2 + (AveLocation.Y - wall.Foot.y) ^ 2))
                '#####CALCULATE FOR EXTERNAL EDGES######
                PlanNodesList = New List(Of Node3D)
                PlanNodesList = wall.Foot.ReturnPlanNodeList(0)
                For Each n3 As Node3D In PlanNodesList
                    Radius = Math.Max(Radius, Math.Sqrt((n3.X - AveLocation.X) ^ 2 + (n3.Y - AveLocation.Y) ^ 2))
                Next
                '###################################
            Next
        End Sub
        Public Function IntersectsWithCrossSection(ByRef Xint As Double, ByRef Yint As Double, ByRef THETArad As Double, ByRef Xmin As Double, ByRef Xmax As Double) As Boolean
            'Return the boundary intersection with the cross section so as to draw the structure units
            Dim CirclePointX(0) As Double
            Dim CirclePointY(0) As Double
            If Not LineCircleIntersect(Xint, Yint, THETArad, AveLocation.X, AveLocation.Y, Radius, CirclePointX(0), CirclePointY(0)) Then
                Return False
            End If
            'PROCEED FOR EVERY CIRCLEPOINT
            If THETArad <> 0 Then Move_Coordinates(CirclePointX, CirclePointY, -Xint, -Yint) : Rotate_CoordinatesMult(CirclePointX, CirclePointY, 0, 0, -THETArad) : Move_Coordinates(CirclePointX, CirclePointY, Xint, 0)
            ' The range is widened by Radius on both sides, because the hit point can lie up to
            ' one radius from any part of the building. For example, Xmin=0, Xmax=50 and Radius=10
            ' accept x from -10 to 60.
            If CirclePointX(0) >= Xmin - Radius And CirclePointX(0) <= Xmax + Radius Then Return True
            Return False 'DOES NOT INTERSECT WITH CROSS SECTION DATA RANGE
        End Function
        Public Function IntersectsWithCrossSectionLine(ByRef N1 As Node3D, ByRef N2 As Node3D) As Boolean 'or needs not being tided
            Dim CirclePointX(0) As Double
            Dim CirclePointY(0) As Double
            Dim SectionTHETA As Double = FindAnglefromX(N1, N2)
            If Not LineCircleIntersect(N1.X, N1.Y, SectionTHETA, AveLocation.X, AveLocation.Y, Radius, CirclePointX(0), CirclePointY(0)) Then
                Return False
            End If
            Dim CirclePointNode As New Node3D With {.X = CirclePointX(0), .Y = CirclePointY(0)}
            'PROCEED FOR EVERY ISECTION POINT
            Dim SectionL = Node_DistancePlan(N1, N2)
            Dim CircleP1 As Double = Node_DistancePlan(N1, CirclePointNode)
            Dim CircleP2 As Double = Node_DistancePlan(CirclePointNode, N2)
            ' The circle point must lie on the segment N1-N2: its two distances must add up to the
            ' segment length, within 1% after rounding to 3 decimals. For example, a length of 20
            ' accepts a sum up to 20.2.
            If Math.Round(CircleP1 + CircleP2, 3) > 1.01 * Math.Round(SectionL, 3) Then Return False

            If SectionTHETA <> 0 Then Move_Coordinates(CirclePointX, CirclePointY, -N1.X, -N1.Y) : Rotate_CoordinatesMult(CirclePointX, CirclePointY, 0, 0, -SectionTHETA) : Move_Coordinates(CirclePointX, CirclePointY, N1.X, 0)
            Return True
        End Function
        Public Sub DrawOnSection(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                 ByRef MyI As ProjectInformation, ByRef SCLOAD As Double, ByRef Xint As Double, ByRef Yint As Double, ByRef THETArad As Double, OptShowNames As Boolean)
            'wALL SURCHARGE ENVIRONMENT DRAWING
            Dim cNode As New NODE(False) With {.X = Xint, .Y = Yint}
            Dim MyPen As New Pen(Color.Orange, 2)
            Dim CheckStructure, CheckStructureSurcharge As Boolean
            'DETERMINE EXISTING STATE
            If Deactivate < 0 Then
                'ACTIVATED BY DEFAULT
                CheckStructure = True
                CheckStructureSurcharge = True
            Else
                'ITS ACTIVITY IS CHECKED AT GIVEN STAGE
                If MyN >= Deactivate Then
                    'IF DEACTIVATION STAGE EXCEEDS THE CURRENT STAGE THEN IT CAN EXIST EVEN AS CONSTRUCTION ELEMENT
                    CheckStructure = KeepExternalWalls 'IF DESIGN ELEMENTS SHOULD BE INCLUDED AS WELL
                    CheckStructureSurcharge = False
                Else 'IF ITS DEACTIVATION STAGE IS MORE THAN N, THEN IT EXISTS IN ITS ENTIRETY
                    CheckStructure = True
                    CheckStructureSurcharge = True
                End If
            End If
            ' Footing detail and surcharge drawing are switched off below a ScaleX threshold. The
            ' thresholds are 2 and 3 for SI and 6 and 9 for other unit systems.
            Dim CheckFoot As Boolean = True
            If MyI.UnitSystem = UnitType.SI Then
                If MyG.ScaleX < 2 Then CheckFoot = False
            Else
                If MyG.ScaleX < 6 Then CheckFoot = False

            End If

            If CheckStructureSurcharge Then
                Dim CheckSurcharges = True
                If MyI.UnitSystem = UnitType.SI Then
                    If MyG.ScaleX < 3 Then CheckSurcharges = False
                Else
                    If MyG.ScaleX < 9 Then CheckSurcharges = False
                End If

                For Each tri As MeshTriangle In Triangles
                    If tri.U IsNot Nothing And tri.TYPE = 0 Then
                        ' The triangle outline is drawn only when UniformSurcharge_Draw reports
                        ' that it drew the surcharge on this section.
                        If UniformSurcharge_Draw(MyN, g, tri.U, Yint, Xo, Yo, MyG, MyI, SCLOAD, MyFontSmall, THETArad, Xint, CheckSurcharges) Then
                            tri.DrawIntersectedTriangleSection(g, cNode, THETArad, VertProj, Xo, Yo, MyG, MyPen)
                        End If

                    End If
                Next

            End If
            MyPen.Dispose()

            'DRAW FOOTING 
            Dim WallCenterStart As New NODE(False) With {.X = Xint, .Y = Yint}
            Dim WallCenterend As New NODE(False)
            If CheckStructure Then
                For Each exWall As ExtrudedWall In Walls
                    ' A footing is drawn only when the section ray from (Xint, Yint) at THETArad
                    ' crosses the wall segment NN1-NN2.
                    If VectorLineSegmentIntersect(WallCenterStart, THETArad, exWall.NN1, exWall.NN2, WallCenterend, False) Then
                        If exWall.Foot IsNot Nothing Then exWall.Foot.DrawOnRotatedAxis(g, MyG.ScaleX, MyG.ScaleY, MyG, MyN, Xo, Yo, MyI, False, CheckFoot, Mod_Math.DEG(THETArad), Xint, Yint)
                    End If
                Next
            End If

            'DRAW STRUCTURE NAME

            If CheckStructure And OptShowNames Then
                Dim tNode As NODE = AveLocation.Clone(True)
                ' The label sits above the centre rotated into section coordinates, 30 pixels
                ' above TopEL.
                Rotate_Coordinates(tNode, Xint, Yint, -THETArad)
                Dim lx As Integer = Xo + (tNode.X - MyG.Xmin) * MyG.ScaleX
                Dim ly As Integer = Yo + (MyG.Ymax - TopEL) * MyG.ScaleY - 30
                Dim nameWidth As Integer
                Dim mySize As SizeF = g.MeasureString(GoogleID, MyFontSmall)
                nameWidth = mySize.Width
                ' When the GoogleID fits within 1.1 radii in pixels, the label is two horizontal
                ' lines. Otherwise it is one vertical combined label, drawn only if its height
                ' fits within one radius. If neither fits, no name is drawn.
                If nameWidth <= 1.1 * MyG.ScaleX * Radius Then
                    RotateStringCentered(g, Name, 0, lx, ly, MyFontMedium, False)
                    ly += 15
                    RotateStringCentered(g, GoogleID, 0, lx, ly, MyFontSmall, False)
                Else
                    'FORM A MULTIPLE LINE NAME
                    Dim MultiLineName = Name & vbNewLine & GoogleID
                    mySize = g.MeasureString(MultiLineName, MyFontSmall)
                    If mySize.Height < MyG.ScaleX * Radius Then
                        ly -= (nameWidth / 2)
                        RotateStringCentered(g, MultiLineName, 90, lx, ly, MyFontSmall, False)
                    End If
                End If

            End If
        End Sub


        Public Shared Sub DrawExtrudedBuildingsOnSection(ByRef MyN As Integer, ByRef EXT As List(Of ExtrudedStructure), ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                 ByRef MyI As ProjectInformation, ByRef SCLOAD As Double, ByRef Xint As Double, ByRef Yint As Double, ByRef THETArad As Double, OptDrawText As String)

            For Each es As ExtrudedStructure In EXT
                If es.IntersectsWithCrossSection(Xint, Yint, THETArad, MyG.Xmin, MyG.Xmax) Then
                    ' OptDrawText is converted to Boolean at run time. It must hold text such as
                    ' "True" or "False", or the conversion throws.
                    es.DrawOnSection(MyN, g, MyG, Xo, Yo, MyI, SCLOAD, Xint, Yint, THETArad, OptDrawText)
                End If
            Next


        End Sub
        ''' <summary>
        ''' Returns whether the structure exists at stage MyN, fully or only through its footings.
        ''' </summary>
        Public Function IsActive(ByRef MyN As Integer) As Boolean
            'DETERMINE EXISTING STATE
            If Deactivate < 0 Then
                'ACTIVATED BY DEFAULT
                Return True
            Else
                'ITS ACTIVITY IS CHECKED AT GIVEN STAGE
                If MyN >= Deactivate Then
                    'IF DEACTIVATION STAGE EXCEEDS THE CURRENT STAGE THEN IT CAN EXIST EVEN AS CONSTRUCTION ELEMENT
                    'THEREFORE IT MIGHT APPLY SURCHAGES ONLY AS A CONSTUCTION ELEMENT
                    'EITHER CONSTRUCTION ELEMENTS ARE INCLUDED (KeepExternalWalls=TRUE) OR NOT
                    Return KeepExternalWalls
                Else 'IF ITS DEACTIVATION STAGE IS MORE THAN N, THEN IT EXISTS IN ITS ENTIRETY
                    Return True
                End If
            End If

        End Function
        Public Sub CalculateSurchargeOnWall(ByRef MyN1 As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MyU As Integer, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer,
                                   ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySoils As List(Of Soil),
                                   ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            'this object can be linked to a design section that interacts with a HelixPile only for calculating the effect of HelicoPiles to the extruded object (horizontal surcharge and then vertical loads mainly from footings)
            'in that case, there should be no surcharges from this object projected to the HelixPile soil profile and there should be no walls (non HelixPiles) attached

            'DETERMINE EXISTING STATE with the Design Section State, not the extruded object state
            Dim CheckStructure, CheckStructureSurcharge As Boolean
            CheckStructure = True
            CheckStructureSurcharge = True
            ' The state is judged with the stage number passed in. From the deactivation stage on,
            ' surcharges stop, and the structure still counts only through KeepExternalWalls.
            If Deactivate >= 0 Then
                'ITS ACTIVITY IS CHECKED AT GIVEN STAGE
                If MyN1 >= Deactivate Then
                    'IF DEACTIVATION STAGE EXCEEDS THE CURRENT STAGE THEN IT CAN EXIST EVEN AS CONSTRUCTION ELEMENT
                    CheckStructure = KeepExternalWalls 'IF DESIGN ELEMENTS SHOULD BE INCLUDED AS WELL
                    CheckStructureSurcharge = False
                End If
            End If
            ' When neither surcharges nor footings apply, nothing is added to the wall.
            If (CheckStructureSurcharge = False And CheckStructure = False) Then Exit Sub 'that is it is a not designed and it does not count as construction element
            Dim SectionTHETA As Double = RAD(DS.AngleFromY) 'RADIANS FROM Y AXIS
            Dim DistanceLimit As Double = 15
            Dim DistanceLimit1 As Double = 15
            ' Any unit system beyond SI narrows both zone distances from 15 to 5.
            If DS.ProjectInfo.UnitSystem > UnitType.SI Then
                DistanceLimit = 5 : DistanceLimit1 = 5
            End If
            ' Triangles are limited to the surface extent of the first soil state of stage Windex.
            Dim YlimitF As Double = DS.Staging(Windex).S(0).SurfaceL(0).X
            Dim YlimitR As Double = DS.Staging(Windex).S(0).GetRightXLimit
            If CheckStructureSurcharge Then
                For Each tri As MeshTriangle In Triangles
                    If tri.U IsNot Nothing And tri.TYPE = 0 Then
                        If tri.IsWithinZone(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, SectionTHETA, DistanceLimit, DistanceLimit1, VertProj, YlimitF, YlimitR) Then
                            ' Windex is set to -1 on each triangle surcharge before it is placed
                            ' on the wall.
                            tri.U.Windex = -1
                            UniformSurcharge_PlaceToWall(MyN1, tri.U, ST, MyW, Windex, DS.ProjectInfo.UnitSystem, tempUserCode, SoilCase1, -1, DS, DR_Side, EchoString, UseStandardFactorB, StandardFactor, P3)
                        End If

                    End If
                Next
            End If

            'EXTRUDED STRUCTURES DO NOT GIVE VERTICAL LOADS!
        End Sub
        Public Shared Sub CalculateLoadsOnSection(ByRef MyN As Integer, ByRef EXT As List(Of ExtrudedStructure), ByRef ST As Stage, ByRef MyW As WallResults, ByRef Windex As Integer, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer,
                               ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySoils As List(Of Soil),
                               ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)


            ' ONLY MAKE CALCULATIONS FOR STRUCTURES WITHIN THE EXAMINED STRUCTURE AND IGNORE STRUCTURES ALREADY CALCULATED
            Dim cXint As Double = DS.Staging(0).MyWall.X
            Dim cYint As Double = DS.Staging(0).MyWall.Y
            Dim cTHETA As Double = RAD(DS.AngleFromY)
            Dim YlimitF As Double = ST.SurfaceL(0).X
            Dim YlimitR As Double = ST.GetRightXLimit
            For Each es As ExtrudedStructure In EXT
                If es.IntersectsWithCrossSection(cXint, cYint, cTHETA, YlimitF, YlimitR) Then
                    'check wether is active
                    If es.IsActive(MyN) Then
                        EchoString = EchoString & "* Extruded Structure " & es.Name & " examined." & vbNewLine
                        ' The unit system is passed as MyU.
                        es.CalculateSurchargeOnWall(MyN, ST, MyW, Windex, DS.ProjectInfo.UnitSystem, tempUserCode, SoilCase1, DS, DR_Side, EchoString, UseStandardFactorB, StandardFactor, MySoils, MyScratch, P3)
                    End If

                End If
            Next
        End Sub

        Public Function CalculateSurchargeOnPoint(ByRef MyN1 As Integer, ByRef ST As Stage, ByRef Windex As Integer, ByRef MyU As Integer, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer,
                                  ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySoils As List(Of Soil),
                                  ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep,
                                  ByRef xPT As Double, ByRef yPT As Double, ByRef zPT As Double, ByRef IsGlobalPT As Boolean, ByRef v As Double) As Double
            'ΜΟΝΟ ΟΡΙΖΟΝΤΙΕΣ ΦΟΡΤΙΣΕΙΣ
            'this object can be linked to a design section that interacts with a HelixPile
            Dim CheckStructure, CheckStructureSurcharge As Boolean
            CheckStructure = True
            CheckStructureSurcharge = True
            If Deactivate >= 0 Then
                'ITS ACTIVITY IS CHECKED AT GIVEN STAGE
                If MyN1 >= Deactivate Then
                    'IF DEACTIVATION STAGE EXCEEDS THE CURRENT STAGE THEN IT CAN EXIST EVEN AS CONSTRUCTION ELEMENT
                    CheckStructure = KeepExternalWalls 'IF DESIGN ELEMENTS SHOULD BE INCLUDED AS WELL
                    CheckStructureSurcharge = False
                End If
            End If
            ' Returns 0 when the structure contributes neither surcharges nor footings at this
            ' stage.
            If Not CheckStructureSurcharge And Not CheckStructure Then Return 0
            Dim PointLoads As Double = 0
            Dim SectionTHETA As Double = RAD(DS.AngleFromY) 'RADIANS FROM Y AXIS
            Dim DistanceLimit As Double = 15
            Dim DistanceLimit1 As Double = 15
            If DS.ProjectInfo.UnitSystem > UnitType.SI Then
                DistanceLimit = 5 : DistanceLimit1 = 5
            End If
            Dim YlimitF As Double = DS.Staging(Windex).S(0).SurfaceL(0).X
            Dim YlimitR As Double = DS.Staging(Windex).S(0).GetRightXLimit

            If CheckStructureSurcharge Then
                ' CALCULATE TRIANGLE SURCHARGE LOAD
                Dim QX As Double() = New Double(0) {}, BX As Double() = New Double(0) {}, QV As Double() = New Double(0) {}
                Dim VX As Double() = New Double(0) {}, VY As Double() = New Double(0) {}
                BX(0) = xPT
                VX(0) = zPT
                VY(0) = yPT
                QV(0) = v
                Dim FromL As Double = 1
                Dim cSTRIP As Integer = UnitPropertyEnum.STRIP
                ' FromL is 1 for MyU below 2. Otherwise it is a quarter of the SI length unit over
                ' the length unit of MyU-1: a ratio r gives FromL = r/4.
                If MyU >= 2 Then FromL = 1 / 4 * UnitConvert(UnitType.SI).L / UnitConvert(MyU - 1).L
                For Each tri As MeshTriangle In Triangles
                    If tri.U IsNot Nothing And tri.TYPE = 0 Then
                        If tri.IsWithinZone(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, SectionTHETA, DistanceLimit, DistanceLimit1, VertProj, YlimitF, YlimitR) Then
                            tri.U.Windex = -1
                            CALC_UniformAreaSurchargeQx(MyN1, QX, BX, VY, VX, QV, tri.U, FromL, cSTRIP, tempUserCode.S(0).F_LP, SectionTHETA)
                            PointLoads += QX(0)
                        End If

                    End If
                Next
            End If

            ' Footing loads are still added after deactivation when KeepExternalWalls is set,
            ' while the area surcharges are already excluded.
            If CheckStructure Then
                '##########################
                For Each exWall As ExtrudedWall In Walls

                    Dim WPT As Node3D = exWall.Foot.ReturnTransformedCenterCoord(DS.MyWall(0).X, DS.MyWall(0).Y, DS.AngleFromY, MyN1)
                    ' The load factor is taken at the footing centre transformed into section
                    ' coordinates for this stage.
                    Dim LFac As Double = LoadFactor_Footing(MyN1, exWall.Foot, -1, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, WPT.X)
                    PointLoads += CDbl(Calc_SX3D_Footing_AtPoint(MyN1, exWall.Foot, ST, xPT, yPT, zPT, 0, SectionTHETA, DS.Staging(0).MyWall, v, LFac, False, DS, P3))
                Next
                '###########################
            End If
            Return PointLoads
        End Function
        Public Function CalculateSurchargeOnPointVertical(ByRef MyN1 As Integer, ByRef ST As Stage, ByRef Windex As Integer, ByRef MyU As Integer, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer,
                                  ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MySoils As List(Of Soil),
                                  ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep,
                                  ByRef xPT As Double, ByRef yPT As Double, ByRef zPT As Double, ByRef IsGlobalPT As Boolean, ByRef v As Double) As Double
            'ΜΟΝΟ ΚΑΘΕΤΑ ΦΟΡΤΙΣΕΙΣ
            'this object can be linked to a design section that interacts with a HelixPile
            Dim CheckStructure, CheckStructureSurcharge As Boolean
            CheckStructure = True
            CheckStructureSurcharge = True
            If Deactivate >= 0 Then
                'ITS ACTIVITY IS CHECKED AT GIVEN STAGE
                If MyN1 >= Deactivate Then
                    'IF DEACTIVATION STAGE EXCEEDS THE CURRENT STAGE THEN IT CAN EXIST EVEN AS CONSTRUCTION ELEMENT
                    CheckStructure = KeepExternalWalls 'IF DESIGN ELEMENTS SHOULD BE INCLUDED AS WELL
                    CheckStructureSurcharge = False
                End If
            End If
            If Not CheckStructureSurcharge And Not CheckStructure Then Return 0
            Dim PointLoads As Double = 0
            Dim SectionTHETA As Double = RAD(DS.AngleFromY) 'RADIANS FROM Y AXIS
            Dim DistanceLimit As Double = 15
            Dim DistanceLimit1 As Double = 15
            If DS.ProjectInfo.UnitSystem > UnitType.SI Then
                DistanceLimit = 5 : DistanceLimit1 = 5
            End If
            Dim YlimitF As Double = DS.Staging(Windex).S(0).SurfaceL(0).X
            Dim YlimitR As Double = DS.Staging(Windex).S(0).GetRightXLimit

            If CheckStructureSurcharge Then
                ' CALCULATE TRIANGLE SURCHARGE LOAD
                Dim QZ As Double() = New Double(0) {}, BX As Double() = New Double(0) {}, QV As Double() = New Double(0) {}
                Dim VX As Double() = New Double(0) {}, VY As Double() = New Double(0) {}
                BX(0) = xPT
                VX(0) = zPT
                VY(0) = yPT
                QV(0) = v
                Dim FromL As Double = 1
                Dim cSTRIP As Integer = UnitPropertyEnum.STRIP
                If MyU >= 2 Then FromL = 1 / 4 * UnitConvert(UnitType.SI).L / UnitConvert(MyU - 1).L
                For Each tri As MeshTriangle In Triangles
                    If tri.U IsNot Nothing And tri.TYPE = 0 Then
                        If tri.IsWithinZone(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, SectionTHETA, DistanceLimit, DistanceLimit1, VertProj, YlimitF, YlimitR) Then
                            tri.U.Windex = -1
                            CALC_UniformAreaSurchargeQz(MyN1, QZ, BX, VY, VX, QV, tri.U, FromL, cSTRIP, tempUserCode.S(0).F_LP)
                            PointLoads += QZ(0)
                        End If

                    End If
                Next
            End If
            If CheckStructure Then
                ' Caps the stage index at the number of stages, so the soil state is always taken
                ' from a stage no later than the last one.
                Dim maxStage As Integer = Math.Min(MyN1, DS.GetNumberOfStages)
                '##########################

                For Each exWall As ExtrudedWall In Walls
                    Dim WPT As Node3D = exWall.Foot.ReturnTransformedCenterCoord(DS.MyWall(0).X, DS.MyWall(0).Y, DS.AngleFromY, MyN1)
                    Dim LFac = LoadFactor_Footing(MyN1, exWall.Foot, -1, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, WPT.X)
                    ' Vertical footing stress is evaluated against the stage-0 wall's soil state
                    ' at the capped stage.
                    PointLoads += Calculate_SZ_Footing_AtPoint(MyN1, exWall.Foot, xPT, yPT, zPT, v, DS.Staging(0).S(maxStage), DS.Staging(0).MyWall, DS, P3)

                Next

            End If
            Return PointLoads
        End Function


    End Class

End Module

Partial Module MOD_ExtrudedStructure
    Partial Class ExtrudedStructure

        Public Function CalculateSurchargeOnPointVerticalP3(ByRef MyN1 As Integer, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer,
                                                            ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                                            ByRef MySoils As List(Of Soil), ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep,
                                                            ByRef xPT As Double, ByRef yPT As Double, ByRef zPT As Double, ByRef v As Double, ByRef THETArad As Double) As Double

            'CALCULATES SETTLEMENT FROM Gaussian Function, 
            'using the load factors of the nearest stage

            'PLACES A UNIFORM VERTICAL SEAFLOOR LOAD
            ' AND OR AT NODES IN VERTICAL CROSS SECTION
            'Depending on the number of data points
            '2 (Extruded in Plan) and 3 (Wall Loads) 

            'FROM THE EXTRUDED LOADS ARE APPLIED TO THE NODES DIRECTLY
            'CONSISTENT WITH THE DEFORMATION THEORY OF FEM

            'FROM THE WALLS (CLOSED FORM) are converted to FACE LOADS
            'THE APPLICATION OF FEM LOADS USES THE FULL GAUSSIAN QUADRATURE INTEGRATION BASED ON P1 to P2 FACE LOAD
            'CALCUALTE DEFLECTION FROM THE FACE LOAD
            'THE INTEGRAL OF THE FACE PRESSURE MULTIPLIES THE DEFLECTION TO GET DEFORMATION ENERGY

            'OUTPUTS: WORK; DEFORMATION ENERGY

            Dim ActiveVert As Boolean = True
            Dim ActiveWall As Boolean = True
            ' A negative Deactivate means the structure is never removed. From stage Deactivate
            ' onward, the slab and area loads stop, and the walls remain only when
            ' KeepExternalWalls is set.
            If Deactivate >= 0 Then
                If MyN1 >= Deactivate Then
                    ActiveVert = False
                    ActiveWall = Me.KeepExternalWalls
                End If
            End If

            Dim UNITSYSTEM As Integer = P3.GeneralInfo.UnitSystem

            '==============================================================================================
            ' DONT CALC IF TOTALLY REMOVED
            If ActiveVert = False And ActiveWall = False Then Return 0.0

            Dim SS As Double = 0.0#
            Dim RR As Double
            Dim G1, G2 As Double
            Dim SeaFloorload As Double
            G1 = 15.0#
            G2 = 15.0#
            ' Half-width of the search zone around the point: 15 for unit systems 0 and 1, and 5
            ' above that. With xPT = 100 and G1 = 15, only triangles within 85 to 115 are
            ' considered.
            If P3.GeneralInfo.UnitSystem > 1 Then
                G1 = 5.0#
                G2 = 5.0#
            End If
            Dim X1 As Double = xPT - G1
            Dim X2 As Double = xPT + G1
            '==============================================================================================
            'SEAFLOOR LOAD-

            'NOTE MAX OF Q IN THE PLANAR ELEMENTS IS LIMITED

            '=========================================================================================
            'UNIFORM AREAS (works for even load factors varying non uniformly)
            '=========================================================================================
            RR = 0.0#
            If ActiveVert = True Then
                'FIND THE AVERAGE SEAFLOOR LOAD for FACE LOADS
                'rOUND P1 and P2
                Dim P2(0) As Double
                Dim P3x(0) As Double
                Dim P3z(0) As Double
                Dim P3y(0) As Double
                Dim dS(0) As Double
                P3x(0) = xPT
                P3z(0) = zPT
                P3y(0) = yPT
                dS(0) = v
                Dim RN1 As Double = 1.0#
                Dim MaxP As Integer = 5
                ' RN1 stays 1.0 below unit system 2. Otherwise it becomes a quarter of the ratio
                ' between the two length conversion factors.
                If UNITSYSTEM >= 2 Then RN1 = 0.25 * UnitConvert(1).L / UnitConvert(UNITSYSTEM - 1).L

                For Each t In Triangles
                    If Not IsNothing(t.U) And t.TYPE = MeshTriangle.TriangleTypeENUM.Planar Then
                        If t.IsWithinZone(xPT, zPT, THETArad, G1, G2, VertProj, X1, X2) Then
                            t.U.Windex = -1
                            ' The load factor here is always taken from soil case S(0), not from
                            ' SoilCase1.
                            Call MOD_UniformAreaSurcharge.CALC_UniformAreaSurchargeQz(MyN1, P2, P3x, P3y, P3z, dS, t.U, RN1, MaxP, tempUserCode.S(0).F_LP)
                            RR += P2(0)
                        End If
                    End If
                Next
            End If

            '=========================================================================================
            'WALL ELEMENTS- 
            '=========================================================================================
            'Note Foundations Are Always Considered Fixed / Not Mobilized
            If ActiveWall = True Then
                For Each Z1 In Walls
                    'FIND AVE SEAFLOOR LOAD
                    'LOCAL COORDINATES
                    Z1.Foot.ReturnTransformedCenterCoord(xPT, yPT, 0.0#, MyN1)
                    Dim LF As Double = tempUserCode.S(0).F_LP
                    Dim ME_I As Integer = Math.Min(MyN1, Z1.Foot.IsActive.GetUpperBound(0))
                    ' Footings are summed for every wall with no zone test, unlike the planar
                    ' triangles above.
                    SeaFloorload = Footing_Sz3D(Z1.Foot, ME_I, xPT, yPT, zPT, v, THETArad, P3, tempUserCode.S(0).F_LP)
                    RR += SeaFloorload
                    'END LOOP WALL
                Next
            End If
            ' The result is the sum of the triangle and footing contributions. It is 0 when the
            ' structure is fully removed at this stage.
            SS = RR

            Return SS
        End Function

        Public Function StructuresLatLongInsidePerimeter(ByRef P As ProjectArea, ByRef MyI As ProjectInformation) As Boolean
            ' Only AveLocation is tested, not the individual vertices.
            If PointInPolygon(P.Perimeter.PT, Me.AveLocation.X, Me.AveLocation.Y) = True Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Sub FEM_Place_AllStructures(ByRef DS As DesignSection, ByRef EXT As List(Of ExtrudedStructure), ByRef Extrudedloads As ExtrudedBuildingLoad)
            'LOOP AND PLACE LOADS
            Dim CX As Double = DS.Staging(0).MyWall.X
            Dim CY As Double = DS.Staging(0).MyWall.Y
            Dim ANGLErad As Double = RAD(DS.AngleFromY)
            ' Stage lists are sized before any structure adds to them. FEM_Place_2D_LOADS indexes
            ' q, zo, xi and xf by stage number.
            Extrudedloads.redimStgs(DS.GetNumberOfStages)
            Dim ERRlist As New List(Of String)
            For Each ES In EXT
                If ES.IntersectsWithCrossSection(CX, CY, ANGLErad, DS.ProjectInfo.Left, DS.ProjectInfo.Right) = True Then
                    ' A failing structure does not stop the others. Anything it added to
                    ' Extrudedloads before the failure stays there.
                    Try
                        Call ES.FEM_PLace_2D_Loads_AllStages(DS, Extrudedloads)
                    Catch ex As Exception
                        ERRlist.Add(ES.Name & ": " & ex.ToString)
                    End Try
                End If
            Next
            If ERRlist.Count > 0 Then
                Throw New Exception(String.Join(Environment.NewLine, ERRlist))
            End If
        End Sub

        Public Sub FEM_PLace_2D_Loads_AllStages(ByRef DS As DesignSection, ByRef Extrudedloads As ExtrudedBuildingLoad)
            'loop
            Dim SoilCase1 As Integer = DS.Return_UserCodeIndex
            ' Both bounds are inclusive, so the last stage index visited equals
            ' DS.GetNumberOfStages.
            For i = 0 To DS.GetNumberOfStages
                'EACH STAGE
                If Me.IsActive(i) = True Then
                    ' A fresh code object is filled for each stage, so factors never carry over
                    ' from the previous stage.
                    Dim TC As New General_SoilCode
                    DS.Return_TempUserCode(i, TC)
                    Call FEM_Place_2D_LOADS(i, DS, TC, SoilCase1, Extrudedloads)
                End If
            Next

        End Sub

        Public Sub FEM_Place_2D_LOADS(ByRef MyN1 As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef Extrudedloads As ExtrudedBuildingLoad)
            'CALCULATES SETTLEMENT FROM Gaussian Function, 
            'using the load factors of the nearest stage

            'PLACES A UNIFORM VERTICAL SEAFLOOR LOAD
            ' AND OR AT NODES IN VERTICAL CROSS SECTION
            'Depending on the number of data points
            '2 (Extruded in Plan) and 3 (Wall Loads) 

            'FROM THE EXTRUDED LOADS ARE APPLIED TO THE NODES DIRECTLY
            'CONSISTENT WITH THE DEFORMATION THEORY OF FEM

            'FROM THE WALLS (CLOSED FORM) are converted to FACE LOADS
            'THE APPLICATION OF FEM LOADS USES THE FULL GAUSSIAN QUADRATURE INTEGRATION BASED ON P1 to P2 FACE LOAD
            'CALCUALTE DEFLECTION FROM THE FACE LOAD
            'THE INTEGRAL OF THE FACE PRESSURE MULTIPLIES THE DEFLECTION TO GET DEFORMATION ENERGY
            '==============================================================================================
            'SEAFLOOR LOAD-
            Dim X1, X2 As Double
            Dim theta As Double = RAD(DS.AngleFromY)
            X1 = DS.ProjectInfo.Left
            X2 = DS.ProjectInfo.Right
            'NOTE MAX OF Q IN THE PLANAR ELEMENTS IS LIMITED
            Dim LoadFactor As Double = ReturnLoadFactorSimpleFE(DS.Staging(0).S(MyN1), tempUserCode, SoilCase1)
            For Each t In Triangles
                If Not IsNothing(t.U) And t.TYPE = MeshTriangle.TriangleTypeENUM.Planar Then
                    Dim isecPTS() As Double
                    If t.U.InteresectedPointList(MyN1, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, theta, X1, X2, isecPTS) = True Then
                        ' The intersection call can report True without returning points.
                        If Not IsNothing(isecPTS) Then
                            ' Only the first qZ value is used, so the load is uniform across the
                            ' strip.
                            Dim Q As Double = t.U.qZ(0) * LoadFactor
                            Dim Z As Double = t.U.Z(0)
                            Dim Z1 As Double = Y_SurfaceGeneral(MyN1, isecPTS(0), DS, Project3D)
                            Dim Z2 As Double = Y_SurfaceGeneral(MyN1, isecPTS(1), DS, Project3D)
                            ' Load elevation is capped at the ground surface at both ends of the
                            ' strip. With triangle Z = 10 and surface values of 8.5 and 9, the
                            ' load sits at 8.5.
                            Z = Math.Min(Z, Z1)
                            Z = Math.Min(Z, Z2)
                            ' q, zo, xi and xf are appended together, so the same index in each
                            ' list describes one load strip. Any new Add must go to all four
                            ' lists, or the strips lose alignment.
                            Extrudedloads.q(MyN1).Add(Q)
                            Extrudedloads.zo(MyN1).Add(Z)
                            Extrudedloads.xi(MyN1).Add(Math.Round(isecPTS(0), 5))
                            Extrudedloads.xf(MyN1).Add(Math.Round(isecPTS(1), 5))
                        End If
                    End If
                End If
            Next

            'check line vert wall intersect
            Dim Pmin As New NODE(False) With {.X = DS.Staging(0).MyWall.X, .Y = DS.Staging(0).MyWall.Y}
            Dim PMx As New NODE(False)
            For Each Z1 In Walls
                'Does the structure line segment cross the vertical line POINT in plan?
                If VectorLineSegmentIntersect(Pmin, theta, Z1.NN1, Z1.NN2, PMx, False) = True Then
                    'Yes there is a POINT- so estimate the seafloor load
                    'use the local coordinates in this case
                    If Z1.Foot IsNot Nothing Then
                        Dim RVals As List(Of Double) = Z1.Foot.IntersectionPTSalongLine(DS.AngleFromY, Pmin.X, Pmin.Y) 'In Global Coordinates
                        If RVals IsNot Nothing Then
                            'X1, X2 limits
                            If Math.Round(Math.Min(RVals(0), RVals(1)), 5) >= X2 Then Continue For
                            If Math.Round(Math.Max(RVals(0), RVals(1)), 5) <= X1 Then Continue For

                            ' Average footing pressure is the first load over the plan area, times
                            ' the stage factor. With P(0) = 600, Bx = 2, By = 3 and a factor of
                            ' 1.2, this gives 100 * 1.2 = 120. A zero Bx or By gives an infinite
                            ' or NaN pressure, because Double division does not throw.
                            Dim Qavg As Double = Z1.Foot.P(0) / (Z1.Foot.Bx * Z1.Foot.By) * LoadFactor
                            Dim ZEL As Double = Z1.Foot.z
                            Extrudedloads.q(MyN1).Add(Qavg)
                            Dim Z2, Z3 As Double
                            Z2 = Y_SurfaceGeneral(MyN1, RVals(0), DS, Project3D)
                            Z3 = Y_SurfaceGeneral(MyN1, RVals(1), DS, Project3D)
                            ZEL = Math.Min(ZEL, Z2)
                            ZEL = Math.Min(ZEL, Z3)
                            Extrudedloads.zo(MyN1).Add(ZEL)
                            ' The strip is clipped to the section limits after rounding. Footing
                            ' ends at 48 and 55 with X2 = 50 give xi = 48 and xf = 50.
                            Extrudedloads.xi(MyN1).Add(Math.Max(Math.Round(Math.Min(RVals(0), RVals(1)), 5), X1))
                            Extrudedloads.xf(MyN1).Add(Math.Min(Math.Round(Math.Max(RVals(1), RVals(0)), 5), X2))
                        End If
                    End If
                End If
            Next
        End Sub

        Public Function ReturnLoadFactorSimpleFE(ByRef MyST As Stage, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer)
            ' Returns F_LP of SoilCase1 when either code option is on, and 1.0 otherwise.
            If MyST.SoilCode_Use Then
                Return tempUserCode.S(SoilCase1).F_LP
                'Note: Choice of F_LP or F_LPfavor handeled earlier- 
            Else
                If MyST.UseMultipleCodes Then
                    Return tempUserCode.S(SoilCase1).F_LP
                Else
                    Return 1.0#
                End If
            End If
        End Function

        Public Shared Sub RemoveStructuresOutsidePerimeter(ByRef P As ProjectArea, ByRef MyI As ProjectInformation, ByRef L As List(Of ExtrudedStructure))
            'not necessary - the streucture location is caluclated as the average of the walls
            ' so can not have a far off location.
            If L.Count = 0 Then Exit Sub

            P.Perimeter.SetLocalCoordinatesFromGlobal(MyI)
            ' A perimeter with two or fewer points encloses no area, so the list is left as it is.
            If P.Perimeter.PT_GLOBAL.Count <= 2 Then Exit Sub

            ' Removing from the end keeps the indices still to be visited unchanged.
            For i = L.Count - 1 To 0 Step -1
                If L(i).StructuresLatLongInsidePerimeter(P, MyI) = False Then
                    L.RemoveAt(i)
                End If
            Next
        End Sub

        Public Sub MoveElevations(ByRef DZ As Double)
            'GLOBAL
            Me.TopEL += DZ
            ' An indexed loop with write-back, rather than For Each, makes the change reach the
            ' list element whether NODE is a class or a structure.
            For i = 0 To VertLatLong.Count - 1
                Dim N1 = VertLatLong(i)
                Mod_Math.MoveNodeZ(N1, DZ)
                VertLatLong(i) = N1
            Next
            For i = 0 To VertProj.Count - 1
                Dim N1 = VertProj(i)
                Mod_Math.MoveNodeZ(N1, DZ)
                VertProj(i) = N1
            Next
            'Modify Surcharge
            For Each T As MeshTriangle In Triangles
                If IsNothing(T.U) = False Then
                    'DELTA Z ONLY
                    'KEEP LOCAL COORDINATES OF SURCHARGES
                    T.U.MoveZ(DZ, 0, True)
                End If
            Next
            For Each W In Walls
                W.NN1.Z += DZ
                W.NN2.Z += DZ
                W.TopEL += DZ
                W.BaseEL += DZ
                If IsNothing(W.Foot) = False Then W.Foot.z += DZ
            Next
        End Sub

        Public Sub MoveInPlan(ByRef DX As Double, ByRef DY As Double)
            'GLOBAL
            For i = 0 To VertProj.Count - 1
                Dim N1 = VertProj(i)
                Mod_Math.MoveNode(N1, DX, DY)
                VertProj(i) = N1
            Next
            For Each W In Walls
                If IsNothing(W.Foot) = False Then
                    W.Foot.x += DX
                    W.Foot.y += DY
                End If
                Mod_Math.MoveNode(W.NN1, DX, DY)
                Mod_Math.MoveNode(W.NN2, DX, DY)
            Next
            'Modify Surcharge
            For Each T As MeshTriangle In Triangles
                ' Only planar triangles have their surcharge outline moved.
                If T.TYPE = MeshTriangle.TriangleTypeENUM.Planar Then
                    If IsNothing(T.U) = False Then
                        'SAME LOCAL COORDINATES BUT MOVE The origin
                        For i1 = 0 To T.U.X.GetUpperBound(0)
                            T.U.X(i1) += DX
                            T.U.Y(i1) += DY
                        Next
                    End If
                End If
            Next
            Mod_Math.MoveNode(AveLocation, DX, DY)
        End Sub

        Public Shared Sub MoveAllStructuresPlan(ByRef L As List(Of ExtrudedStructure), ByRef DX As Double, ByRef DY As Double)
            For Each X In L
                X.MoveInPlan(DX, DY)
            Next
        End Sub

        Public Shared Sub MoveElevations(ByRef DZ As Double, ByRef L As List(Of ExtrudedStructure))
            For Each X In L
                X.MoveElevations(DZ)
            Next
        End Sub

        Function ApplicableToWallSimple(ByRef DS As DesignSection) As Integer
            'SIMPLE CHECK POSITION WITH AVE STAGE 0 X, Y LOCATION
            Dim EFFECTIVE_SIDE As Integer = 0
            If DS.UseRightWall = True Then
                Dim xStruct As Double = Me.AveLocation.X
                Dim yStruct As Double = Me.AveLocation.Y
                'A STRUCTURE LOCATION IS RELATIVE TO A RIGHT SIDE WALL WORKING DOWN AND TO THE LEFT
                'IT BUILDING IS ON AN ANGLE- ROTATE THE STRUCTURE POINT SO THE SECTIONL COORDINATES
                'CAN BE USED
                If DS.AngleFromY <> 0.0 Then
                    Rotate_Coordinates(xStruct, yStruct, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -RAD(DS.AngleFromY))
                End If
                ' Returns 0 when UseRightWall is off or the structure lies left of the stage 0
                ' wall. Returns -1 strictly between the stage 0 and stage 1 walls, and 1
                ' otherwise, including exactly at either wall. The last two cases read Staging(1).
                If xStruct < DS.Staging(0).MyWall.X Then
                    EFFECTIVE_SIDE = 0
                ElseIf xStruct > DS.Staging(0).MyWall.X And xStruct < DS.Staging(1).MyWall.X Then
                    'USE CRITICAL SETTLEMENT
                    EFFECTIVE_SIDE = -1
                Else
                    EFFECTIVE_SIDE = 1
                End If
            End If
            Return EFFECTIVE_SIDE

        End Function


        Function GetWallSide(ByRef MyW As WallInstance, ByRef DS As DesignSection) As Integer
            Dim EFFECTIVE_SIDE As Integer = 1
            Dim xStruct As Double = Me.AveLocation.X
            Dim yStruct As Double = Me.AveLocation.Y

            'A STRUCTURE LOCATION IS RELATIVE TO A RIGHT SIDE WALL WORKING DOWN AND TO THE LEFT
            'IT BUILDING IS ON AN ANGLE- ROTATE THE STRUCTURE POINT SO THE SECTIONL COORDINATES
            'CAN BE USED
            If DS.AngleFromY <> 0.0 Then
                Rotate_Coordinates(xStruct, yStruct, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -RAD(DS.AngleFromY))
            End If
            ' Returns -1 when the rotated structure point is at or left of MyW.X, and 1 otherwise.
            If xStruct <= MyW.X Then
                EFFECTIVE_SIDE = -1
            End If
            Return EFFECTIVE_SIDE

        End Function

        Public Sub SetCriticalBuildingDamageSummary()
            ' Indices start at -1 and DZmax at 0, so any real result replaces them. With no
            ' results, the summary keeps these values.
            Dim crit As New Building_SettlementDamage
            crit.DamageIndex_BoscardinCording = -1
            crit.DamageIndex_Hogging = -1
            crit.DamageIndex_Cr = -1
            crit.DamageIndexMax = -1
            crit.DZmax = 0.0#
            If IsNothing(WallDamageResults) = False Then
                For i = 0 To WallDamageResults.Count - 1
                    Dim P As New Building_SettlementDamage
                    P = WallDamageResults(i).SetMaxBLDGsettlementDamage
                    crit = WallDamageResults(i).SetMaxBLDGsettlementDamage(P, crit)
                Next
                ' DZmax is rebuilt from each wall result's own maximum settlement, whatever the
                ' merge left in it. Each result's DZmax is also overwritten.
                crit.DZmax = 0.0#
                For i = 0 To WallDamageResults.Count - 1
                    WallDamageResults(i).DZmax = WallDamageResults(i).ReturnMaxSettlement
                    crit.DZmax = Math.Max(crit.DZmax, WallDamageResults(i).DZmax)
                Next
            End If

            Me.WallDamageSummary = crit
        End Sub

        ''' <summary>
        ''' Needs WallDamageResults set, because Nothing throws here. The first index is the field
        ''' (16 rows) and the second is the stage column. When headers are included, column 0 holds
        ''' the labels and stage i goes in column i + 1.
        ''' </summary>
        Public Function GenerateDamageMaxSummaryForAllWalls(ByRef MyI As ProjectInformation, Optional IncludeHeadersB As Boolean = True) As String(,)
            Dim rowcount As Integer = -1
            Dim colcount As Integer = WallDamageResults.Count - 1
            If IncludeHeadersB = True Then colcount += 1
            Dim B(15, colcount) As String
            If IncludeHeadersB = True Then
                rowcount += 1
                B(0, rowcount) = "Stage"
                B(1, rowcount) = GREEK_Epsilon & ".H.Max"
                B(2, rowcount) = GREEK_Epsilon & ".T.Max"
                B(3, rowcount) = GREEK_Epsilon & ".P.Max"
                B(4, rowcount) = GREEK_BETA
                B(5, rowcount) = GREEK_THETA & ".out"
                B(6, rowcount) = GREEK_GAMMA & ".Max"
                B(7, rowcount) = GREEK_GAMMA & ".Ave"
                B(8, rowcount) = "C.p (" & MyI.UnitD & ")"
                B(9, rowcount) = "C.t (" & MyI.UnitD & ")"
                B(10, rowcount) = "Cr.p (" & MyI.UnitD & ")"
                B(11, rowcount) = "Cr.t (" & MyI.UnitD & ")"
                B(12, rowcount) = "Damage Cat"
                B(13, rowcount) = "Dam. Crack width"
                B(14, rowcount) = "Dam. Boscardin"
                B(15, rowcount) = "Dam. Burland"
            End If
            Dim DamIdnex As New BuildingDamageAssessmentMethods
            For i = 0 To WallDamageResults.Count - 1
                Dim P As New Building_SettlementDamage
                P = WallDamageResults(i).SetMaxBLDGsettlementDamage
                rowcount += 1
                B(0, rowcount) = i & ": " & WallDamageResults(i).Describe
                B(1, rowcount) = Math.Round(P.eH, 6)
                B(2, rowcount) = Math.Round(P.eT, 6)
                B(3, rowcount) = Math.Round(P.eP, 6)
                B(4, rowcount) = Math.Round(P.Beta, 6)
                B(5, rowcount) = Math.Round(P.ROToutOfPlane, 6)
                B(6, rowcount) = Math.Round(P.gammaMax, 6)
                B(7, rowcount) = Math.Round(P.gammaAve, 6)
                ' Crack and displacement values keep one more decimal than the project
                ' displacement rounding.
                B(8, rowcount) = Math.Round(P.Cp, MyI.RoundDX + 1)
                B(9, rowcount) = Math.Round(P.Ct, MyI.RoundDX + 1)
                B(10, rowcount) = Math.Round(P.CrPmax, MyI.RoundDX + 1)
                B(11, rowcount) = Math.Round(P.CrTmax, MyI.RoundDX + 1)
                B(12, rowcount) = DamIdnex.ReturnDamageCatDescribe(P.DamageIndexMax)
                B(13, rowcount) = DamIdnex.ReturnDamageCatDescribe(P.DamageIndex_Cr)
                B(14, rowcount) = DamIdnex.ReturnDamageCatDescribe(P.DamageIndex_BoscardinCording)
                B(15, rowcount) = DamIdnex.ReturnDamageCatDescribe(P.DamageIndex_Hogging)
            Next
            Return B
        End Function

        Public Sub ModifyUnits(ByRef u As UnitConversion, ByRef DoRound As Boolean)
            'MUST MODIFY THE P3 SECTION FIRST- THEN THE ELEVATIONS
            'MUST BE DONE IN THIS WAY- EG VertProj never defines Z
            '===========================================================================================

            Call NodeList_ModifyUnits(VertProj, u, DoRound)
            ' Only Z of the absolute-grid vertices is a length, so X and Y keep their values.
            For Each N In VertLatLong
                N.Z *= u.L
            Next
            If DoRound = True Then
                For Each N In VertLatLong
                    N.Z = Math.Round(N.Z, u.rL)
                Next
            End If
            For Each T As MeshTriangle In Triangles
                T.ModifyUnits(u, DoRound)
            Next
            AveLocation.ModifyUnits(u.L, DoRound)
            ' Lengths scale by u.L, pressures by u.S and gWall by u.g, and rounding happens only
            ' after scaling. With u.L = 2, a TopEL of 10 becomes 20.
            Me.BaseEL *= u.L
            Me.BasementH *= u.L
            Me.qSLAB *= u.S
            Me.qFOOT *= u.S
            Me.qLL *= u.S
            Me.qDL *= u.S
            Me.gWall *= u.g
            Me.TopEL *= u.L
            Me.Tslab *= u.L

            If DoRound = True Then
                BaseEL = Math.Round(BaseEL, u.rL)
                BasementH = Math.Round(BasementH, u.rL)
                qSLAB = Math.Round(qSLAB, u.rS)
                qFOOT = Math.Round(qFOOT, u.rS)
                qLL = Math.Round(qLL, u.rS)
                qDL = Math.Round(qDL, u.rS)
                gWall = Math.Round(gWall, u.rg)
                TopEL = Math.Round(TopEL, u.rL)
                Tslab = Math.Round(Tslab, u.rL)
            End If

            For Each MyW As ExtrudedWall In Walls
                MyW.ModifyUnits(u, DoRound)
            Next

        End Sub

        Public Sub RotateCoord(ByRef REFPT As NODE, ByRef ANGrad As Double)
            '================================================================================
            Mod_Math.Rotate_CoordinatesMult(VertProj, REFPT.X, REFPT.Y, ANGrad)
            '================================================================================
            For Each MyW1 In Walls
                MyW1.RotateCoordinates(REFPT, ANGrad)
            Next

            For Each T1 In Triangles
                T1.Rotate(REFPT, ANGrad)
            Next

        End Sub

        Public Shared Sub RotateCoordList(ByRef L As List(Of ExtrudedStructure), ByRef REFPT As NODE, ByRef ANGRad As Double)
            'ROTATE STRUCTURE FRAMES OF REFERENCE
            For Each s In L
                s.RotateCoord(REFPT, ANGRad)
            Next
        End Sub

        Public Function ReturnBaseArea() As Double
            'or commencement elevation
            ReturnBaseArea = 0.0

            'Assume all triangles in plan are planar/flatbottom
            'no elevation change.
            Dim EL1 As Double = ReturnBaseNodeZ()
            For Each T1 In Triangles
                If T1.TYPE = MeshTriangle.TriangleTypeENUM.Planar Then
                    If TriangleHasElevation(T1, EL1) = True Then
                        If IsNothing(T1.U) = False Then
                            ReturnBaseArea += Region_Area(T1.U.X, T1.U.Y, True)
                        End If
                    End If
                End If
            Next

            'ELSE TRY USING DOWN SLOPIGN SURFACES
            If ReturnBaseArea = 0.0# Then
                For Each T1 In Triangles
                    If T1.TYPE = MeshTriangle.TriangleTypeENUM.Planar Then
                        If IsNothing(T1.U) = False Then
                            ReturnBaseArea += Region_Area(T1.U.X, T1.U.Y, True)
                        End If
                    End If
                Next
            End If
        End Function

        Public Function ReturnBaseNodeZ() As Double
            ' With no vertices, the base elevation is 0.0.
            If Me.VertProj.Count = 0 Then Return 0.0
            Dim z As Double = VertProj(0).Z
            For Each p In VertProj
                z = Math.Min(z, p.Z)
            Next
            Return z
        End Function

        Public Function TriangleHasElevation(ByRef t As MeshTriangle, ByRef EL1 As Double) As Boolean
            ' Elevations match after rounding to 3 decimals with the default to-even midpoint
            ' rule. 10.0004 and 9.9996 both give 10.000, while 10.0006 gives 10.001 and does not
            ' match.
            If Math.Round(EL1, 3) = Math.Round(VertProj(t.N1).Z, 3) Then
                Return True
            ElseIf Math.Round(EL1, 3) = Math.Round(VertProj(t.N2).Z, 3) Then
                Return True
            ElseIf Math.Round(EL1, 3) = Math.Round(VertProj(t.N3).Z, 3) Then
                Return True
            Else
                Return False
            End If
        End Function

    End Class


End Module

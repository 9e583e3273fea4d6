' Reduces an extruded wall's mesh triangles to two plan endpoints, builds a strip footing under
' the line between them, and packages the wall's geometry into settlement results. SetNodes must
' run before SetFooting, because the footing's length, centre and angle all come from NN1 and NN2.
' SetFooting must run before WallBaseEL, WallHeight, GetWallSide, RotateCoordinates and
' GenerateForExtrudedWall, since each of these reads Foot. The endpoint matching methods compare
' NN1 and NN2 in plan between walls so that connected walls in a list can be found.
Option Explicit On
Imports ValriLix
Partial Module MOD_ExtrudedStructure


    Partial Public Class ExtrudedWall




        ''' <summary>
        ''' Finds the two wall nodes farthest apart in plan with two passes of farthest-point
        ''' search. Example: if plan nodes lie at x = 0, 2, 5 and 10 and A starts at 2, the first
        ''' pass moves B to 10 (distance 8). The second pass then moves A to 0 (distance 10). With
        ''' an empty TLIST the method returns and NN1 and NN2 are left unchanged.
        ''' </summary>
        Public Sub SetNodes(ByRef v As List(Of NODE), ByRef T As List(Of MeshTriangle))
            If Me.TLIST.Count = 0 Then Return
            Dim i As Integer
            Dim A, B As Integer
            A = T(TLIST(0)).N1 ' start with the four corner points of first triangle
            B = T(TLIST(0)).N2 'will be distance in plan
            Dim MAXDIST, d As Double
            'find two working points,ain and bin

            MAXDIST = Node_DistancePlan(v(A), v(B))
            ' First pass keeps A fixed and moves B to the node farthest from A.
            For i = 0 To Me.TLIST.Count - 1 'cycle to the rest of the triangles IN wall1 
                d = Node_DistancePlan(v(A), v(T(TLIST(i)).N1))
                If d > MAXDIST Then
                    MAXDIST = d
                    B = T(TLIST(i)).N1
                End If
                d = Node_DistancePlan(v(A), v(T(TLIST(i)).N2))
                If d > MAXDIST Then
                    MAXDIST = d
                    B = T(TLIST(i)).N2
                End If
                d = Node_DistancePlan(v(A), v(T(TLIST(i)).N3))
                If d > MAXDIST Then
                    MAXDIST = d
                    B = T(TLIST(i)).N3
                End If
            Next
            'check 4 corners again with B
            For i = 0 To Me.TLIST.Count - 1 'cycle to the rest of the triangles IN wall1 
                ' Second pass measures from the new B. MAXDIST still holds the A to B distance, so
                ' A changes only if some node lies farther from B than that.
                d = Node_DistancePlan(v(B), v(T(TLIST(i)).N1))
                If d > MAXDIST Then
                    MAXDIST = d
                    A = T(TLIST(i)).N1
                End If
                d = Node_DistancePlan(v(B), v(T(TLIST(i)).N2))
                If d > MAXDIST Then
                    MAXDIST = d
                    A = T(TLIST(i)).N2
                End If
                d = Node_DistancePlan(v(B), v(T(TLIST(i)).N3))
                If d > MAXDIST Then
                    MAXDIST = d
                    A = T(TLIST(i)).N3
                End If
            Next
            ' Only the plan coordinates are copied; any Z on NN1 and NN2 is left as it was.
            Me.NN1.X = v(A).X
            Me.NN1.Y = v(A).Y

            Me.NN2.X = v(B).X
            Me.NN2.Y = v(B).Y
        End Sub
        Public Sub SetFooting(ByRef MyI As ProjectInformation, ByRef BuildingBaseEL As Double)
            Me.Foot = New Footing(False)
            Dim BX As Double = 3.0
            ' BX is 3.0, or 1.5 when UnitSystem is above 1. That gives Dx = 0.5 or 0.25, and T =
            ' 2.0 or 1.0.
            If MyI.UnitSystem > 1 Then BX = 1.5
            Foot.Name = Name
            Foot.Shape = 0 'strip foot
            Foot.Dx = BX / 6
            Foot.Dy = Foot.Dx
            Foot.nMin = 5
            Foot.Bx = BX

            Foot.L = TopEL - BuildingBaseEL
            Foot.T = Math.Round(BX * 2.0 / 3.0, 1)
            ' The footing's length along the wall equals the plan distance between the endpoints.
            Foot.By = Node_DistancePlan(NN1, NN2)
            Foot.RedimStages(0, False)
            ' Setting z to the base elevation minus T puts the top of the footing at
            ' BuildingBaseEL, which is the value WallBaseEL later returns.
            Foot.z = (BuildingBaseEL) - Foot.T
            ' The stage-0 entries are written only after RedimStages(0, False) has been called.
            Foot.IsActive(0) = True

            Foot.x = 0.5 * (NN1.X + NN2.X)
            Foot.y = 0.5 * (NN1.Y + NN2.Y)
            ' FindAnglefromX gives radians, which are converted to degrees before 90 is
            ' subtracted.
            Foot.THETA = 180 * FindAnglefromX(NN1, NN2) / Math.PI - 90
            Dim NCON As MOD_Materials.StructuralMaterial = Project3D.Concrete(0)

            Dim bx0, By0, Wc As Double
            bx0 = Foot.Bx
            By0 = Foot.By
            Wc = Foot.T
            ' DL and LL are multiplied by the wall length to give the stage-0 load.
            Foot.P(0) = (DL + LL) * Foot.By
        End Sub
        Public Function WallBaseEL() As Double
            Return (Foot.z + Foot.T)
        End Function
        Public Function WallHeight() As Double
            Return TopEL - (Foot.z + Foot.T)
        End Function
        Public Function ApplicableToWallSimple(ByRef DS As MOD_DesignSection.DesignSection) As Integer
            'returns 0 if wall caught by staging
            'returns -1 if ALL wall applicable - stage0
            'returns 1 if ALL wall applicable - stage1

            ApplicableToWallSimple = 0
            ' When UseRightWall is False the function returns its default of 0.
            If DS.UseRightWall Then
                Dim x, y As Double
                x = Foot.x
                y = Foot.y

                If DS.AngleFromY <> 0 Then
                    ' Rotating by minus AngleFromY about the first staging wall point means only x
                    ' has to be compared against the staging walls' X values.
                    Rotate_Coordinates(x, y, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -RAD(DS.AngleFromY))
                End If

                If x < DS.Staging(0).MyWall.X Then Return 0
                If x > DS.Staging(0).MyWall.X And x < DS.Staging(1).MyWall.X Then Return -1
                Return 1
            End If
        End Function
        ''' <summary>
        ''' The footing centre is rotated about the first staging wall point, not about MyW. Then an
        ''' X equal to MyW.X counts as the left side.
        ''' </summary>
        Public Function GetWallSide(ByRef MyW As WallInstance, ByRef DS As MOD_DesignSection.DesignSection) As Integer
            'returns -1 if on left
            'returns 1 if on right side

            Dim X, Y As Double
            X = Foot.x
            Y = Foot.y

            If DS.AngleFromY <> 0 Then
                Rotate_Coordinates(X, Y, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -RAD(DS.AngleFromY))
            End If

            If X <= MyW.X Then Return -1  'no intersection 
            Return 1
        End Function
        ''' <summary>
        ''' Both endpoints and the footing centre are rotated about REFPT. The footing angle is
        ''' advanced by the same angle so the footing stays aligned with the wall.
        ''' </summary>
        Public Sub RotateCoordinates(ByRef REFPT As NODE, ByRef ANGrad As Double)
            Rotate_Coordinates(NN1, REFPT.X, REFPT.Y, ANGrad)
            Rotate_Coordinates(NN2, REFPT.X, REFPT.Y, ANGrad)
            Rotate_Coordinates(Foot.x, Foot.y, REFPT.X, REFPT.Y, ANGrad)
            Foot.THETA += DEG(ANGrad)
        End Sub
        Public Function MyEndMatchesWall2AtStart(ByRef w2 As ExtrudedWall) As Boolean
            If Mod_Math.NodesMatchPlan(Me.NN2, w2.NN1, False) Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function MyEndMatchesWall2AtEnd(ByRef w2 As ExtrudedWall) As Boolean
            If Mod_Math.NodesMatchPlan(Me.NN2, w2.NN2, False) Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function MyStartMatchesWall2AtStart(ByRef w2 As ExtrudedWall) As Boolean
            If Mod_Math.NodesMatchPlan(Me.NN1, w2.NN1, False) Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function MyStartMatchesWall1AtEnd(ByRef w2 As ExtrudedWall) As Boolean
            If Mod_Math.NodesMatchPlan(Me.NN1, w2.NN2, False) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' The checks run in a fixed order: end to start, start to start, end to end, then start to
        ''' end. The first match sets the flags. If nothing matches, the ByRef flags are left
        ''' untouched.
        ''' </summary>
        Public Function MatchesWall2(ByRef w2 As ExtrudedWall, ByRef IsStart1 As Boolean, ByRef IsStart2 As Boolean) As Boolean
            If Mod_Math.NodesMatchPlan(Me.NN2, w2.NN1, False) Then
                IsStart1 = False
                IsStart2 = True
                Return True
            End If
            If Mod_Math.NodesMatchPlan(Me.NN1, w2.NN1, False) Then
                IsStart1 = True
                IsStart2 = True
                Return True
            End If
            If Mod_Math.NodesMatchPlan(Me.NN2, w2.NN2, False) Then
                IsStart1 = False
                IsStart2 = False
                Return True
            End If
            If Mod_Math.NodesMatchPlan(Me.NN1, w2.NN2, False) Then
                IsStart1 = True
                IsStart2 = False
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Every other wall sharing an endpoint in plan is returned by its index in ascending
        ''' order. The wall's own index is skipped, and which ends matched is thrown away.
        ''' </summary>
        Public Function ListOfMatchingWalls(ByRef myIndx As Integer, ByRef L As List(Of ExtrudedWall)) As List(Of Integer)
            Dim I As Integer
            Dim IsStart1 As Boolean = False
            Dim IsStart2 As Boolean = False

            Dim LL As New List(Of Integer)
            For I = 0 To L.Count - 1
                If I <> myIndx Then
                    If Me.MatchesWall2(L(I), IsStart1, IsStart2) Then
                        LL.Add(I)
                    End If
                End If
            Next
            Return LL
        End Function
    End Class


    Public Class BuildingDamageGeneratorForExtrudedStructures
        Public Shared Function GenerateForExtrudedWall(ByRef w As ExtrudedWall, ByRef nST As Integer, ByRef DL1 As Double, ByRef ItemIndx As Integer) As BuildingWallSettlementResults

            Dim MyS As BuildingWallSettlementResults = New BuildingWallSettlementResults()
            ' The wall length is the plan distance between the endpoints, and the height runs from
            ' the top of the footing to TopEL.
            Dim Lwall As Double = Node_DistancePlan(w.NN1, w.NN2)
            Dim Hwall As Double = w.WallHeight
            Dim EL As Double = w.WallBaseEL


            MyS.SetAll(nST, DL1, w.NN1.X, w.NN1.Y, w.NN2.X, w.NN2.Y, EL, Hwall)
            ' After SetAll, each result entry has its X and Y set from the wall's end nodes.
            For I = 0 To MyS.RES.Count - 1
                MyS.SetXYfromWallFromNodes(MyS.RES(I))
            Next

            'location,position,type,DA
            MyS.Index = ItemIndx
            MyS.Describe = CStr(ItemIndx) + ":" + w.Name
            MyS.HwallCLEAR = Hwall
            MyS.LwallCLEAR = Lwall
            MyS.Describe = w.Name

            MyS.LoadBearingType = 1 'continues retaining
            MyS.IsLocationType = 1 'wall is AWAY

            MyS.WallType = w.Type
            MyS.MatCritIndex = w.MatCritIndex
            MyS.eCrit = w.eCrit
            Return MyS
        End Function

        Public Sub SetXwallFromNodes()

        End Sub
    End Class

    Public Class NodeProvider
        Inherits VertexProvider
        Public PT As List(Of sVector3)
        ''' <summary>
        ''' Returns the stored point directly. The index must lie within PT.
        ''' </summary>
        Public Function GetPointByIndex(index As Integer) As sVector3
            Return Me.PT(index)
        End Function

        Public Function GetPointIndicesList() As System.Collections.Generic.List(Of Integer)
            Dim LL As List(Of Integer)
            Return LL
        End Function

        Public Sub New()

        End Sub
    End Class
End Module

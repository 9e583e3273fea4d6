Partial Module MOD_PyPile
    Partial Public Class PyPile

        ''' <summary>
        ''' Builds the p-y mesh of one pile from its stress points (one pile node per point, top
        ''' down): beam elements between nodes, a fixed twin node per pile node, a p-y element
        ''' (lateral, both directions) and a t-z element (axial, AxialSpring / AxialSpringTension)
        ''' per node, and a q-z element per helix plate plus the tip. Ids follow the writers: pile
        ''' nodes nodeIndex+1..+N, then the fixed nodes; p-y elements eleIndex+1..+N, then the
        ''' N-1 pile elements, the t-z and the plate elements. nodeIndex and eleIndex are advanced
        ''' past them; matIndex and sectionIndex are not (ModelTclPilegroup advances them), but t-z
        ''' elements take material matIndex+2N+i and plates matIndex+3N+k, as that advance implies.
        ''' UseCylinderMode drops plates whose curves carry no load (neutralised in cylinder mode).
        ''' </summary>
        Public Sub ParseMeshPilegroup(ByRef nodeIndex As Integer, ByRef matIndex As Integer, ByRef eleIndex As Integer, ByRef sectionIndex As Integer, ByRef Mesh As StressPoint, ByVal ist As Integer, ByRef TipPlate As HelicPlateResults, ByRef Plates() As HelicPlateResults, ByRef UseCylinderMode As Boolean)
            Dim N As Integer = Mesh.X.Length
            MeshPileLine(Mesh, nodeIndex, eleIndex + N, sectionIndex)
            restrictedNodes.Clear() : PYElements.Clear() : PZElements.Clear() : PZPlateElements.Clear() : SoilLayersBySTP.Clear()
            Dim ConvC As Double = MOD_3D_Project.GeneralInfo.ConvC
            For i = 0 To N - 1
                Dim nd As meshNodePY = PileNodes(i)
                restrictedNodes.Add(New meshNodePY(nodeIndex + N + i + 1, nd.x, nd.y, nd.z))
                PYElements.Add(New meshElement With {.id = eleIndex + i + 1, .Nodei = nd.id, .Nodej = nodeIndex + N + i + 1})
                PZElements.Add(New meshElement With {.id = eleIndex + 2 * N - 1 + i + 1, .Nodei = nd.id, .Nodej = nodeIndex + N + i + 1,
                    .matId = matIndex + 2 * N + i + 1, .PYresponsep = SpringCopy(Mesh.AxialSpring, i, 1, nd.z), .PYresponsen = SpringCopy(Mesh.AxialSpringTension, i, -1, nd.z)})
                ' Per-node soil from the stress point (SPT/CPT estimates); nodes above ground keep
                ' an empty slot so the list stays aligned with PileNodes.
                Dim lay As Layer = Nothing
                If UseSoilPropertiesFromStressPoints AndAlso nd.z <= Depth0 Then
                    If Mesh.SL IsNot Nothing AndAlso i <= Mesh.SL.GetUpperBound(0) AndAlso Mesh.SL(i) IsNot Nothing Then
                        Dim sv As Single = If(Mesh.SVtot Is Nothing, 0, Mesh.SVtot(i) * ConvC)
                        lay = getSPTlayer(sv, Mesh.SL(i), nd.z - Depth0)
                    End If
                    If lay Is Nothing Then lay = If(SoilLayers.FirstOrDefault(Function(s) s.zi >= nd.z And nd.z > s.zf), SoilLayers.LastOrDefault())
                End If
                SoilLayersBySTP.Add(lay)
            Next
            ' Plates hang on the nearest pile node, the tip plate on the last one.
            Dim pls As New List(Of HelicPlateResults)
            If Plates IsNot Nothing Then pls.AddRange(Plates.Where(Function(p) p IsNot Nothing))
            If TipPlate IsNot Nothing Then pls.Add(TipPlate)
            Dim e As Integer = eleIndex + 3 * N - 1
            For k = 0 To pls.Count - 1
                Dim pl As HelicPlateResults = pls(k)
                Dim j As Integer = N - 1
                If pl IsNot TipPlate Then j = Enumerable.Range(0, N).OrderBy(Function(q) (PileNodes(q).x - pl.X) ^ 2 + (PileNodes(q).y - pl.Y) ^ 2 + (PileNodes(q).z - pl.Z) ^ 2).First()
                Dim c As PYresponse = SpringCopy(pl.MyPY, ist, 1, pl.Z), t As PYresponse = SpringCopy(pl.MyPYtension, ist, -1, pl.Z)
                If UseCylinderMode AndAlso c.P.All(Function(v) v = 0) AndAlso t.P.All(Function(v) v = 0) Then Continue For
                e += 1
                PZPlateElements.Add(New meshElement With {.id = e, .Nodei = PileNodes(j).id, .Nodej = restrictedNodes(j).id,
                    .matId = matIndex + 3 * N + PZPlateElements.Count + 1, .PYresponsep = c, .PYresponsen = t})
            Next
            nodeIndex += 2 * N
            eleIndex = e
        End Sub

        ''' <summary>
        ''' Mesh of a pile embedded in the 3D soil continuum: pile nodes and beam elements only
        ''' (the soil bricks replace the springs; recordConnectionFEMsoil ties them). The points
        ''' come from preparePilemesh, which carries coordinates only. Plates and treatAsRaft
        ''' have no part in this model.
        ''' </summary>
        Public Sub ParseMeshPilegroupFEM(ByRef nodeIndex As Integer, ByRef matIndex As Integer, ByRef eleIndex As Integer, ByRef sectionIndex As Integer, ByRef Mesh As StressPoint, ByVal ist As Integer, ByRef TipPlate As HelicPlateResults, ByRef Plates() As HelicPlateResults, ByRef treatAsRaft As Boolean)
            MeshPileLine(Mesh, nodeIndex, eleIndex, sectionIndex)
            restrictedNodes.Clear() : PYElements.Clear() : PZElements.Clear() : PZPlateElements.Clear() : SoilLayersBySTP.Clear()
            nodeIndex += PileNodes.Count
            eleIndex += PileElements.Count
        End Sub

        ''' <summary>
        ''' Pile nodes (ids nodeIndex+1..) at the stress points with widths, tributary length and
        ''' distance from the head; beam elements (ids firstEle+1..) from node k to k+1 with the
        ''' section in force at their mid-length; head point loads and distributed loads.
        ''' </summary>
        Private Sub MeshPileLine(ByRef Mesh As StressPoint, ByVal nodeIndex As Integer, ByVal firstEle As Integer, ByVal sectionIndex As Integer)
            PileNodes.Clear() : PileElements.Clear()
            Dim cDX As Double = MOD_3D_Project.GeneralInfo.ConvDX
            Dim N As Integer = Mesh.X.Length
            For i = 0 To N - 1
                Dim nd As New meshNodePY(nodeIndex + i + 1, Mesh.X(i), Mesh.Y(i), Mesh.Z(i))
                nd.D = ValAt(Mesh.D_Shaft, i, 0) * cDX
                nd.Dx = ValAt(Mesh.xWidth, i, nd.D / cDX) * cDX
                nd.Dy = ValAt(Mesh.yWidth, i, nd.D / cDX) * cDX
                If i > 0 Then nd.LfromTOP = PileNodes(i - 1).LfromTOP + nd.DistanceFromNode(PileNodes(i - 1))
                PileNodes.Add(nd)
            Next
            For i = 0 To N - 1
                Dim a As Double = If(i > 0, PileNodes(i).LfromTOP - PileNodes(i - 1).LfromTOP, 0)
                Dim b As Double = If(i < N - 1, PileNodes(i + 1).LfromTOP - PileNodes(i).LfromTOP, 0)
                PileNodes(i).ProjectionLength = (a + b) / 2
            Next
            For k = 0 To N - 2
                Dim L0 As Double = PileNodes(k).LfromTOP, L1 As Double = PileNodes(k + 1).LfromTOP
                Dim el As New meshElement With {.id = firstEle + k + 1, .Nodei = PileNodes(k).id, .Nodej = PileNodes(k + 1).id, .sectionId = sectionIndex + SectionIndexAt((L0 + L1) / 2)}
                ' Each distributed load becomes one point load per element: the resultant of the
                ' overlapped part at its centroid (fraction of the element length).
                For Each q As trapezoidload In TrapezoidalLoads
                    Dim s As Double = Math.Max(L0, q.Ls), f As Double = Math.Min(L1, q.Lf)
                    If f <= s OrElse q.Lf <= q.Ls Then Continue For
                    Dim at = Function(v0 As Double, v1 As Double, x As Double) v0 + (v1 - v0) * (x - q.Ls) / (q.Lf - q.Ls)
                    Dim xs As Double = at(q.QXs, q.QXf, s), xf As Double = at(q.QXs, q.QXf, f)
                    Dim xc As Double = If(xs + xf = 0, (s + f) / 2, s + (f - s) * (xs + 2 * xf) / (3 * (xs + xf)))
                    el.Px.Add((xs + xf) / 2 * (f - s))
                    el.Py.Add((at(q.QZs, q.QZf, s) + at(q.QZs, q.QZf, f)) / 2 * (f - s))
                    el.Pz.Add((at(q.QYs, q.QYf, s) + at(q.QYs, q.QYf, f)) / 2 * (f - s))
                    el.xl.Add((xc - L0) / (L1 - L0))
                Next
                PileElements.Add(el)
            Next
            ' Head loads; thetaSign makes the batter angle positive when the lateral load acts
            ' against the side the pile leans to (out-batter) and negative with it (in-batter).
            Dim hd As meshNodePY = PileNodes(0)
            For Each P As ForceLoad In PointLoads
                hd.Px += P.Px : hd.Py += P.Py : hd.Pz += P.Pz : hd.Mx += P.Mxx : hd.Myy += P.Myy
            Next
            thetaSign = -Math.Sign(hd.Px * Math.Cos(planAngle * Math.PI / 180) + hd.Py * Math.Sin(planAngle * Math.PI / 180))
        End Sub

        ''' <summary>
        ''' Index into PileSections of the section at distance L from the head: the Li segment for
        ''' non-helical piles and stone columns; for helical shafts the grouted / cased / RC-only
        ''' / combined section by the ranges the section builders recorded.
        ''' </summary>
        Private Function SectionIndexAt(ByVal L As Double) As Integer
            If PileSections.Count <= 1 Then Return 0
            If Not IsHelical AndAlso Li IsNot Nothing Then
                Dim n As Integer = Math.Min(Li.Count, PileSections.Count)
                For k = 0 To n - 1
                    If Li(k).isWithIn(L) Then Return k
                Next
                Return If(L <= 0, 0, n - 1)
            End If
            Dim inExt As Boolean = externalF > externalS AndAlso L >= externalS AndAlso L <= externalF
            Dim inGrout As Boolean = groutF > groutS AndAlso L >= groutS AndAlso L <= groutF
            If inExt And inGrout Then Return PileSections.Count - 1 ' the combined section is added last
            Dim t As Integer = If(inGrout, 2, 0)
            If inExt Then t = If(LrcONLY > 0 AndAlso L < LrcONLY, 6, 3)
            Return Math.Max(0, PileSections.FindIndex(Function(s) s.GENERAL_TYPE = t OrElse (t = 3 AndAlso s.GENERAL_TYPE = 5)))
        End Function

        ''' <summary>
        ''' Copy of curve i of src with y turned from displacement units into model lengths
        ''' (ConvDX, the conversion the callers leave out). A missing curve gives a two-point
        ''' placeholder of the given sign, which recordUniaxialMaterials disables.
        ''' </summary>
        Private Function SpringCopy(ByVal src() As PYresponse, ByVal i As Integer, ByVal sgn As Integer, ByVal pos As Double) As PYresponse
            Dim r As New PYresponse With {.POS = pos}
            If src IsNot Nothing AndAlso i <= src.GetUpperBound(0) AndAlso src(i).P IsNot Nothing AndAlso src(i).y IsNot Nothing AndAlso src(i).P.Length > 1 Then
                r.P = CType(src(i).P.Clone(), Double())
                r.y = src(i).y.Select(Function(v) v * MOD_3D_Project.GeneralInfo.ConvDX).ToArray()
            Else
                r.P = {0, sgn * 0.000000000001} : r.y = {0, sgn * MOD_3D_Project.GeneralInfo.ConvDX}
            End If
            Return r
        End Function

        Private Shared Function ValAt(ByVal a() As Double, ByVal i As Integer, ByVal dflt As Double) As Double
            If a Is Nothing OrElse i > a.GetUpperBound(0) OrElse a(i) <= 0 Then Return dflt
            Return a(i)
        End Function

    End Class
End Module

' Builds analysis geometry for tunnel cross-sections, then runs code-based capacity checks on the
' tunnel results active at a stage. updategenericsection picks one of four shape builders. Each
' builder checks the dimensions and, if they are invalid, returns without changing the section.
' Otherwise it replaces o.GenericSection with a new genericTunnelSection that holds one control
' segment with its linings, an Lmax value, and a closed outline polygon stored in Areas and copied
' into polysegmentEx. Update_TunnelDesign fetches the design factors once, then visits every
' tunnel instance and its active results, passing a fire resistance value taken from that
' instance's fire options.
Imports System.Math
Partial Module MOD_Tunnels
    ''' <summary>
    ''' Updates a single tunnel section for analysis to ensure that all properties are 
    ''' </summary>
    Friend Sub updategenericsection(ByRef o As TunnelSection)
        'update the segments properties
        If o.SHAPE_TYPE = SectionType.HORSESHOE Then
            ' Shape types other than these four fall through and leave o unchanged.
            Call UpdateHorseSHoeAnalysisSection(o)
        ElseIf o.SHAPE_TYPE = SectionType.RECTANGULAR Then
            Call UpdateRectAnalysisSection(o)
        ElseIf o.SHAPE_TYPE = SectionType.CIRCULAR Then
            Call UpdateCircularAnalysisSection(o)
        ElseIf o.SHAPE_TYPE = SectionType.OVAL Then
            Call UpdateOvalAnalysisSection(o)
        End If
    End Sub

    Friend Sub UpdateCircularAnalysisSection(ByRef o As TunnelSection)
        ' A zero or negative radius returns before GenericSection is replaced, so any earlier
        ' geometry stays in place.
        If o.r <= 0 Then Exit Sub
        Dim j As New List(Of controlSegment) : Dim cs As New controlSegment
        Dim N As Integer = 25
        For i = 0 To N - 1
            ' At i=0 the angle is PI/2, giving node (0,-r), the bottom of a circle centred on the
            ' origin; near i=N/4 it reaches (r,0). Because y is negated, the 25 nodes run bottom,
            ' right, top, left (counterclockwise) in steps of 14.4 degrees.
            cs.actualsegment.n.Add(New MeshNode(i, o.r * Math.Cos(PI / 2 - i / N * 2 * PI), -o.r * Math.Sin(PI / 2 - i / N * 2 * PI), 0)) 'stange - angles go counterclockwise by default and it should be negative
        Next
        ' Repeating the first point with id 0 closes the ring, giving 26 nodes.
        cs.actualsegment.n.Add(New MeshNode(0, o.r * Math.Cos(PI / 2), -o.r * Math.Sin(PI / 2), 0))
        ' The initial lining is added only when the flag is set, and always ahead of the final
        ' lining.
        If o.HAS_INITIAL_PROP Then cs.linings.Add(New segmentLining("Initial lining", o.LiningId_Initial))
        cs.linings.Add(New segmentLining("Final lining", o.LiningId_final))
        j.Add(cs)
        o.GenericSection = New genericTunnelSection
        o.GenericSection.Lmax = o.r
        o.GenericSection.ControlableSegmentsEx = j
        'get polysegment here....
        Dim ps As New MeshPolySegment
        ' The same 26 points are rebuilt as new MeshNode objects, so the control segment and the
        ' area outline hold separate nodes.
        For i = 0 To N - 1
            ps.n.Add(New MeshNode(i, o.r * Math.Cos(PI / 2 - i / N * 2 * PI), -o.r * Math.Sin(PI / 2 - i / N * 2 * PI), 0))
        Next
        ps.n.Add(New MeshNode(0, o.r * Math.Cos(PI / 2), -o.r * Math.Sin(PI / 2), 0))
        o.GenericSection.Areas.Add(ps)
        ' polysegmentEx receives a copy made by copyme, not the same object that was added to
        ' Areas.
        o.GenericSection.polysegmentEx = ps.copyme
    End Sub
    Friend Sub UpdateOvalAnalysisSection(ByRef o As TunnelSection)
        ' Both semi-axes must be positive, which keeps the square root in the radius formula above
        ' zero.
        If Not (o.rH > 0 And o.rV > 0) Then Exit Sub
        Dim j As New List(Of controlSegment) : Dim cs As New controlSegment
        Dim N As Integer = 25
        For i = 0 To N - 1
            ' Polar radius of an ellipse with horizontal semi-axis rH and vertical semi-axis rV:
            ' ri equals rH at angle 0 and rV at -90 degrees. For rH=2 and rV=1 the first node is
            ' (2,0), and the negative angle with negated y makes the nodes run counterclockwise
            ' from the right.
            Dim ri = o.rH * o.rV / Math.Sqrt((o.rV * Math.Cos(-i * 2 * PI / N)) ^ 2 + (o.rH * Math.Sin(-i * 2 * PI / N)) ^ 2)
            cs.actualsegment.n.Add(New MeshNode(i, ri * Math.Cos(-i / N * 2 * PI), -ri * Math.Sin(-i / N * 2 * PI), 0)) 'stange - angles go counterclockwise by default and it should be negative
        Next
        ' At angle 0 the formula reduces to rH, so the ring closes on (rH,0).
        Dim ri1 = o.rH * o.rV / Math.Sqrt((o.rV * Math.Cos(0)) ^ 2 + (o.rH * Math.Sin(0)) ^ 2)
        cs.actualsegment.n.Add(New MeshNode(0, ri1 * Math.Cos(0), -ri1 * Math.Sin(0), 0))
        cs.linings.Add(New segmentLining("Wall lining", o.LiningId_wall))
        j.Add(cs)
        o.GenericSection = New genericTunnelSection
        ' The larger semi-axis is used as Lmax.
        o.GenericSection.Lmax = Math.Max(o.rV, o.rH)
        o.GenericSection.ControlableSegmentsEx = j
        'get polysegment here....
        Dim ps As New MeshPolySegment
        For i = 0 To N - 1
            Dim ri = o.rH * o.rV / Math.Sqrt((o.rV * Math.Cos(-i * 2 * PI / N)) ^ 2 + (o.rH * Math.Sin(-i * 2 * PI / N)) ^ 2)
            ps.n.Add(New MeshNode(i, ri * Math.Cos(-i / N * 2 * PI), -ri * Math.Sin(-i / N * 2 * PI), 0))
        Next
        Dim ri2 = o.rH * o.rV / Math.Sqrt((o.rV * Math.Cos(0)) ^ 2 + (o.rH * Math.Sin(0)) ^ 2)
        ps.n.Add(New MeshNode(0, ri2 * Math.Cos(0), -ri2 * Math.Sin(0), 0))
        o.GenericSection.Areas.Add(ps)
        o.GenericSection.polysegmentEx = ps.copyme
    End Sub
    Friend Sub UpdateHorseSHoeAnalysisSection(ByRef o As TunnelSection)
        'the horseshoe section is a rectangular base of width b and height H closed by a circular arc with radius r at the top
        If Not (o.b > 0 And o.H > 0 And o.r <> 0) Then Exit Sub
        Dim j As New List(Of controlSegment) : Dim cs As New controlSegment
        cs.actualsegment.n.Add(New MeshNode(0, -o.b / 2, 0, 0))
        cs.actualsegment.n.Add(New MeshNode(1, o.b / 2, 0, 0))
        Dim r As Double = o.r
        Dim b As Double = o.b
        Dim H As Double = o.H
        ' c is the radius of the circle through the springing points (±b/2,H) and the crown
        ' (0,H+r). Solving b²/4+(c-r)²=c² gives this formula, so r acts as the rise of the arch.
        ' For b=4 and r=2, c=2: a semicircle.
        Dim c As Double = b ^ 2 / (8 * r) + r / 2
        Dim xc As Double = 0
        ' The circle centre sits on x=0 at this height, so its top is at H+r.
        Dim yc As Double = H + r - c
        ' Half of the arc's angle. In the b=4, r=2 example, atan2(0,2)=0, so FIInitial=PI/2 and
        ' the arc spans 0 to PI.
        Dim FIInitial As Double = 0.5 * PI - Math.Atan2(c - r, b / 2)
        Dim N As Double = 15 'this die deviders for the arc
        ' i from 0 to N gives 16 nodes running from the right springing (b/2,H) to the left one
        ' (-b/2,H), with ids 3 to 18. The side walls are the straight links from (b/2,0) to the
        ' first arc node and from the last arc node back to (-b/2,0).
        For i As Integer = 0 To N
            Dim xs As Double = xc + c * Math.Cos(PI / 2 - FIInitial + i / N * (2 * FIInitial))
            Dim ys As Double = yc + c * Math.Sin(PI / 2 - FIInitial + i / N * (2 * FIInitial))
            cs.actualsegment.n.Add(New MeshNode(i + 3, xs, ys, 0))
        Next
        cs.actualsegment.n.Add(New MeshNode(0, -o.b / 2, 0, 0))
        cs.linings.Add(New segmentLining("Lining", o.LiningId_base))
        j.Add(cs)
        o.GenericSection = New genericTunnelSection
        ' For example, b=4, H=3 and r=2 give Lmax = Min(4, 5) = 4.
        o.GenericSection.Lmax = Math.Min(b, H + r)
        o.GenericSection.ControlableSegmentsEx = j
        'get polysegment here....
        Dim ps As New MeshPolySegment
        ' The area outline is shifted by -b/2, so it spans x from -b to 0, while the control
        ' segment is centred on x=0.
        ps.n.Add(New MeshNode(0, -o.b / 2 - o.b / 2, 0, 0))
        ps.n.Add(New MeshNode(1, o.b / 2 - o.b / 2, 0, 0))
        ps.n.Add(New MeshNode(2, o.b / 2 - o.b / 2, o.H, 0))
        ' Only the interior arc points 1 to N-1 are added, because the springings are written
        ' explicitly as (0,H) and (-b,H).
        For i As Integer = 1 To N - 1
            Dim xs As Double = xc + c * Math.Cos(PI / 2 - FIInitial + i / N * (2 * FIInitial))
            Dim ys As Double = yc + c * Math.Sin(PI / 2 - FIInitial + i / N * (2 * FIInitial))
            ps.n.Add(New MeshNode(2 + i, xs - o.b / 2, ys, 0))
        Next
        ps.n.Add(New MeshNode(3 + N, -o.b / 2 - o.b / 2, o.H, 0))
        ps.n.Add(New MeshNode(0, -o.b / 2 - o.b / 2, 0, 0))
        o.GenericSection.Areas.Add(ps)
        o.GenericSection.polysegmentEx = ps.copyme
    End Sub
    Friend Sub UpdateRectAnalysisSection(ByRef o As TunnelSection)
        'the analysis section for the shape rectangular is given by a rectangle [-B,0] - [0,H]
        If Not (o.b > 0 And o.H > 0) Then Exit Sub
        Dim j As New List(Of controlSegment) : Dim cs As New controlSegment
        ' -b/2-b/2 evaluates to -b and b/2-b/2 to 0, so the corners are (-b,0), (0,0), (0,H) and
        ' (-b,H), taken counterclockwise and closed by repeating the first.
        cs.actualsegment.n.Add(New MeshNode(0, -o.b / 2 - o.b / 2, 0, 0))
        cs.actualsegment.n.Add(New MeshNode(1, o.b / 2 - o.b / 2, 0, 0))
        cs.actualsegment.n.Add(New MeshNode(2, o.b / 2 - o.b / 2, o.H, 0))
        cs.actualsegment.n.Add(New MeshNode(3, -o.b / 2 - o.b / 2, o.H, 0))
        cs.actualsegment.n.Add(New MeshNode(0, -o.b / 2 - o.b / 2, 0, 0))
        cs.linings.Add(New segmentLining("lining", o.LiningId_base))
        j.Add(cs)
        o.GenericSection = New genericTunnelSection
        ' Lmax is the mean of width and height; for b=4 and H=6 it is 5.
        o.GenericSection.Lmax = (o.b + o.H) / 2
        o.GenericSection.ControlableSegmentsEx = j
        'get polysegment here....
        Dim ps As New MeshPolySegment
        ps.n.Add(New MeshNode(0, -o.b / 2 - o.b / 2, 0, 0))
        ps.n.Add(New MeshNode(1, o.b / 2 - o.b / 2, 0, 0))
        ps.n.Add(New MeshNode(2, o.b / 2 - o.b / 2, o.H, 0))
        ps.n.Add(New MeshNode(3, -o.b / 2 - o.b / 2, o.H, 0))
        ps.n.Add(New MeshNode(0, -o.b / 2 - o.b / 2, 0, 0))
        o.GenericSection.Areas.Add(ps)
        o.GenericSection.polysegmentEx = ps.copyme
    End Sub
    Public Sub Update_TunnelDesign(ByVal MyN As Integer, ByRef MySP As List(Of TunnelInstance), ByRef MyW As WallInstance, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef p3 As Project3D_Deep)

        'ok first lets do the segments...
        If MySP.Count = 0 Then Exit Sub
        'lets get the design value...
        Dim strength As Double = 1.0
        Dim Sf_active As Double = 1.0
        Dim sf_passive As Double = 1.0
        Dim UseDessignValue As Boolean = False
        Dim serSFstress As Double = 1.6
        Dim serSFstrength As Double = 1.2
        Dim SerSF_passive As Double = 1.0
        Dim SerkA As Double = 1.0
        Dim SerkMo As Double = 1.0
        Dim SerKs As Double = 1.0
        Dim serSF_Sliding As Double = 1.0
        Dim ser_SF_Bearing As Double = 1.0
        Dim tempFlag As Boolean
        ' The design factors are set once, before the loop, so every tunnel instance shares them.
        Call SetDesignFactorsForSupport(DS, MyN, tempUserCode, strength, Sf_active, sf_passive, UseDessignValue, serSFstress, serSFstrength, SerSF_passive, SerkA, SerkMo, SerKs, serSF_Sliding, ser_SF_Bearing)
        For j = 0 To MySP.Count - 1
            'so go for every segment
            strength = 1.0
            If UseDessignValue Then strength = sf_passive
            Dim firesection = TunnelFireOptions.ReturnLastPropertiesAtStage(MyN, MySP(j).FireOptions)
            ' restol stays 0 when no fire properties are returned for stage MyN or they are
            ' inactive; otherwise it takes FireRatingMin.
            Dim restol As Double = 0
            If Not firesection Is Nothing Then
                If firesection.IsActive = True Then
                    restol = firesection.FireRatingMin
                End If
            End If
            'now lets go for each section
            For k = 0 To MySP(j).TunnelResults.Count - 1
                ' Only results active at stage MyN are checked.
                If MySP(j).TunnelResults(k).IsActive(MyN) = True Then
                    ' A new MyXML_Result is created for each call and is not kept by this routine.
                    Call CalculateStructuralCapacityWithCodesTunnel(MyN, DS, MySP(j).TunnelResults(k), New MyXML_Result, p3, restol)
                End If
            Next
        Next

    End Sub
End Module

Public Class FRM_RadiusAnalysis
    ''' <summary>
    ''' Set True when OK is clicked and back to False when that run leaves calculationfailed set, so
    ''' after the form closes it is True only when OK produced a result the user accepted.
    ''' </summary>
    Public Pressed_Ok As Boolean = False
    ''' <summary>
    ''' Read only by calculateThetaMax; the radius the dialog shows takes its speed from TextBox1,
    ''' not from this field.
    ''' </summary>
    Public TrainVelocity As Double = 35
    ''' <summary>
    ''' Last radius computed by CalculateRadius, in the display unit (divided by ft_m for English
    ''' units), and the value written into TextBox2.
    ''' </summary>
    Public MinimumCurveRadius As Double = 100
    ''' <summary>
    ''' Used as g by calculateThetaMax and CalculateRadius; CalcRadous and
    ''' CalculateForInduvidualPoints take g from their own parameters instead.
    ''' </summary>
    Public GravitationalPull As Double = 9.81
    ''' <summary>
    ''' Filled by calculateThetaMax as atan(v²/(g·R)) in radians; CalculateForInduvidualPoints
    ''' declares its own local Thetamax and does not read this field.
    ''' </summary>
    Public Thetamax As Double = 0.0
    ''' <summary>
    ''' Always the opposite of CHKBOX_UserDefined.Checked: True while the speed and radius boxes are
    ''' locked.
    ''' </summary>
    Public Automatic As Boolean = True
    ''' <summary>
    ''' Minimum curve radius used by CalculateAllAngles. CalculateRadius, TextBox2_TextChanged and
    ''' BTNOk_Click all write it, so the last of them to run wins; GetDet receives twice this value
    ''' as its circle radius.
    ''' </summary>
    Public Radius As Double = 100
    ''' <summary>
    ''' Input for CalculateAllAngles: a Clone(True) of the alignment handed to the constructor.
    ''' CalculateAllAngles reads it and builds its output in subwayalignmentB.
    ''' </summary>
    Friend subwayalignmentA As MOD_SubwayAlignment.SubwayAlignment
    ''' <summary>
    ''' Output of CalculateAllAngles. Each run replaces it with a new clone of subwayalignmentA, so
    ''' the New here matters only before the first OK.
    ''' </summary>
    Friend subwayalignmentB As New MOD_SubwayAlignment.SubwayAlignment
    ''' <summary>
    ''' Set by getGauge from the preset chosen in ComboBox1; the radius formula reads TextBox5, not
    ''' this field.
    ''' </summary>
    Public Gauge As Double = 1.435
    ''' <summary>
    ''' Message shown by CalculateAllAngles. Each run resets it to the success text, and it gets the
    ''' error text when a corner cannot be fitted.
    ''' </summary>
    Public CalculationString As String = "The Subway line has been smoothed successfully !"
    ''' <summary>
    ''' Set by CalculateAllAngles when any corner fails its length test. It is cleared there if the
    ''' user answers Yes, and cleared again at the end of BTNOk_Click so the next attempt starts
    ''' from False.
    ''' </summary>
    Public calculationfailed As Boolean = False


    ''' <summary>
    ''' Builds the controls only. No alignment is loaded and the form is not shown, so
    ''' subwayalignmentA stays Nothing and the other fields keep their declared defaults.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Prepares the inputs and then blocks in ShowDialog, so the caller regains control only after
    ''' OK or Cancel has closed the form; it can then read Pressed_Ok and subwayalignmentB. The
    ''' English defaults are written first. The two combo selections follow, and each raises its
    ''' SelectedIndexChanged handler when the index changes. Through those handlers CalculateRadius
    ''' has filled TextBox2 and Radius before the user sees the form.
    ''' </summary>
    Friend Sub New(ByRef subwayalignment1 As MOD_SubwayAlignment.SubwayAlignment)
        InitializeComponent()
        ' Only English units rewrite the default boxes and unit labels; SI keeps the values the
        ' controls were built with.
        Select Case Project3D.GeneralInfo.UnitSystem
            Case UnitSystemType.English
                GenerateEnglishSystem()
            Case UnitSystemType.SI
        End Select

        ' Smoothing reads this copy, not subwayalignment1, and writes its output to
        ' subwayalignmentB.
        Me.subwayalignmentA = subwayalignment1.Clone(True)
        TextBox3.Text = subwayalignment1.TAG
        ' Index 0 selects the first speed preset, and CBX_SHAPE_SelectedIndexChanged writes that
        ' speed into TextBox1.
        Me.CBX_SHAPE.SelectedIndex = 0
        ' Index 1 is the first fixed gauge in getGauge, which leaves TextBox5 disabled; index 0
        ' would enable it for a typed gauge.
        Me.ComboBox1.SelectedIndex = 1
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Only a successful or user-accepted run closes the form. On failure CalculateAllAngles asks
    ''' Yes/No and clears calculationfailed on Yes. Yes therefore closes the form with Pressed_Ok
    ''' True and a subwayalignmentB in which the failing corners were copied unchanged. No leaves
    ''' the flag set, keeps the form open and puts Pressed_Ok back to False.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Pressed_Ok = True
        ' Reads the radius box directly, so a typed radius wins over the last derived one. Text
        ' that cannot be converted leaves Radius at its previous value.
        If IsNumeric(TextBox2.Text) Then
            Radius = CDbl(TextBox2.Text)
        End If
        ' Rebuilds subwayalignmentB from subwayalignmentA on every click, so pressing OK again
        ' after a No starts over with the current Radius.
        CalculateAllAngles()


        If Not calculationfailed Then


            Me.Close()
        Else
            Pressed_Ok = False
        End If

        ' Needed because CalculateAllAngles does not reset the flag on entry; without this, a
        ' refused run would still count as failed on the next click even if every corner then
        ' fits.
        calculationfailed = False
    End Sub

    ''' <summary>
    ''' Pressed_Ok is already False here, because any OK click that did not close the form set it
    ''' back.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checking the box unlocks TextBox1 (speed) and TextBox2 (radius) for typing. Unchecking locks
    ''' them again but keeps what they hold, and Radius keeps the last value parsed from TextBox2.
    ''' </summary>
    Private Sub CHKBOX_UserDefined_CheckedChanged(sender As Object, e As EventArgs) Handles CHKBOX_UserDefined.CheckedChanged
        If CHKBOX_UserDefined.Checked = True Then
            Automatic = False
            TextBox1.Enabled = True
            TextBox2.Enabled = True
        Else
            Automatic = True
            TextBox1.Enabled = False
            TextBox2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the point list of subwayaligment. The first point is kept. Each interior corner
    ''' that is not nearly straight goes to calculate3pointsForUnstableAngle, which appends an entry
    ''' point, the moved corner and an exit point; other points are copied. The last point is then
    ''' appended and the new list replaces Points on the object passed in. The limit for the circle
    ''' test comes from CalcRadous with fixed arguments.
    ''' </summary>
    Friend Sub CalculateForInduvidualPoints(ByRef subwayaligment As MOD_SubwayAlignment.SubwayAlignment, ByRef radius As Double, ByRef isSmoothed As Boolean, Optional ByVal trainvelocityMax As Double = 80, Optional ByVal gravitatonalpullCall As Double = 9.81)
        ' The clone serves only as a container for the new list; its points are cleared at once
        ' and refilled in order.
        Dim CalculatedAligment As MOD_SubwayAlignment.SubwayAlignment = subwayaligment.Clone(True)
        CalculatedAligment.Points.Clear()
        CalculatedAligment.Points.Add(subwayaligment.Points(0))

        ' The positional arguments give velocity 70, gauge 1435, g 9.81, cant 160 and deficiency
        ' 100. In SI: 70 km/h is 19.44 m/s, and 19.44² × 1435 / (260 × 9.81) ≈ 212.7. For English
        ' units the result is divided by ft_m.
        Dim Radiusthetamax As Double = CalcRadous(70, 1435, 9.81, 160, 100)
        ' trainvelocityMax is squared as given, with no unit conversion. In SI with the defaults,
        ' 80² / (9.81 × 212.7) ≈ 3.07, and atan gives about 1.26 rad.
        Dim Thetamax As Double = Math.Atan((trainvelocityMax ^ 2) / (gravitatonalpullCall * Radiusthetamax))
        Dim Aligmentcanbesmoothed As Boolean = True
        Dim StartingAngle As Double
        Dim i As Integer = 0
        ' i is increased before use, so the first index handled is 1 and the last is Count - 2,
        ' which keeps Points(i + 1) valid. The first and last points are added outside the loop.
        While i < subwayaligment.Points.Count - 2
            i += 1
            ' The middle argument is the last point already emitted, not Points(i - 1), so after a
            ' rounding the angle is measured against the appended exit point. Mod keeps the sign
            ' of a negative angle.
            StartingAngle = FindAngle_From3Points(subwayaligment.Points(i).Point, CalculatedAligment.Points(CalculatedAligment.Points.Count - 1).Point, subwayaligment.Points(i + 1).Point) Mod (2 * Math.PI)
            Dim tempangle As Double = 0
            ' An angle of exactly 0 or π leaves tempangle at 0 and takes neither branch below, so
            ' this point is not added at all.
            If StartingAngle = 0.0 Or StartingAngle = Math.PI Then
                tempangle = 0.0
            Else
                ' Angles above π are folded to 2π minus the angle, so 3π/2 becomes π/2 and left
                ' and right turns compare alike.
                If StartingAngle > Math.PI Then
                    tempangle = 2 * Math.PI - StartingAngle
                Else
                    tempangle = StartingAngle
                End If
                ' With two or more points emitted, a corner is rounded only if the last emitted
                ' point has shape 0 or the last two both have shape 1. The second case is the pair
                ' calculate3pointsForUnstableAngle leaves at the end (corner and exit point), so
                ' corners in a row can each be rounded. Otherwise the point is copied.
                If CalculatedAligment.Points.Count > 1 Then
                    ' 19/20·π ≈ 2.985 and 21/20·π ≈ 3.299 mark a band of π/20 on each side of π
                    ' that counts as straight. For example, 170° (2.967 rad) is rounded while 175°
                    ' (3.054 rad) is copied.
                    If (tempangle < 19 / 20 * Math.PI Or tempangle > 21 / 20 * Math.PI) And (CalculatedAligment.Points.Last.Shape = 0 Or (CalculatedAligment.Points.Last.Shape = 1 And CalculatedAligment.Points(CalculatedAligment.Points.Count - 2).Shape = 1)) Then

                        Dim ActualChanges As Integer = 0
                        ' The callee's parameter order does not match these local names. The
                        ' output list goes first, and the original alignment goes last, where the
                        ' callee names it CalculatedAligment. Aligmentcanbesmoothed is passed
                        ' ByRef and can only be turned False there.
                        ActualChanges = calculate3pointsForUnstableAngle(CalculatedAligment, subwayaligment.Points(i).Point, CalculatedAligment.Points(CalculatedAligment.Points.Count - 1).Point, subwayaligment.Points(i + 1).Point, Radiusthetamax, Thetamax, StartingAngle, Aligmentcanbesmoothed, i, subwayaligment)
                        ' A positive return would make the loop resume at that index.
                        ' calculate3pointsForUnstableAngle returns -1 on both of its paths, so
                        ' here i only advances by one each pass.
                        If ActualChanges > 0 Then
                            i = ActualChanges
                        End If
                    Else
                        CalculatedAligment.Points.Add(subwayaligment.Points(i))

                    End If

                ElseIf CalculatedAligment.Points.Count > 0 Then
                    ' Reached only while the new list holds just the first point; only that
                    ' point's shape is checked, since there is no second-last point to read.
                    If (tempangle < 19 / 20 * Math.PI Or tempangle > 21 / 20 * Math.PI) And CalculatedAligment.Points(CalculatedAligment.Points.Count - 1).Shape = 0 Then

                        Dim ActualChanges As Integer = 0
                        ActualChanges = calculate3pointsForUnstableAngle(CalculatedAligment, subwayaligment.Points(i).Point, CalculatedAligment.Points(CalculatedAligment.Points.Count - 1).Point, subwayaligment.Points(i + 1).Point, Radiusthetamax, Thetamax, StartingAngle, Aligmentcanbesmoothed, i, subwayaligment)
                        If ActualChanges > 0 Then
                            i = ActualChanges
                        End If
                    Else
                        CalculatedAligment.Points.Add(subwayaligment.Points(i))

                    End If
                End If


            End If



        End While
        ' The last point is always appended as it is. A one-point alignment never enters the loop,
        ' so it comes out with that point twice.
        CalculatedAligment.Points.Add(subwayaligment.Points(subwayaligment.Points.Count - 1))
        ' Assigns the new list to Points on the object passed in, so the caller sees the change
        ' through that same object.
        subwayaligment.Points = CalculatedAligment.Points
        ' isSmoothed is only ever set to True here. When a corner fails the circle test,
        ' isSmoothed keeps whatever value the caller passed in.
        If Aligmentcanbesmoothed Then
            isSmoothed = Aligmentcanbesmoothed
        End If
    End Sub

    ''' <summary>
    ''' Places an entry point toward node1 and an exit point toward node2, both at four fifths of
    ''' the shorter leg from nodeC. It then moves nodeC with getCenter2 and appends the three
    ''' points. Example: nodeC (0,0), node1 (−50,0) and node2 (0,100) give legs of 50 and 100, a
    ''' distance of 40, entry (−40,0) and exit (0,40). The points are appended whether or not the
    ''' circle test passes; a failed test only clears Aligmentcanbesmoothed.
    ''' </summary>
    Friend Function calculate3pointsForUnstableAngle(ByRef Insubwayaligment As MOD_SubwayAlignment.SubwayAlignment, ByRef nodeC As Node3D, ByRef node1 As Node3D, ByRef node2 As Node3D, ByRef radius As Double, ByRef Thetamax1 As Double, ByRef StartingAngle As Double, ByRef Aligmentcanbesmoothed As Boolean, ByRef calcAlignmentIndex As Integer, ByRef CalculatedAligment As MOD_SubwayAlignment.SubwayAlignment)
        Dim x As New AlignmentNode
        ' angle1 and angle2 hold leg lengths, not angles: the distances from the corner to node1
        ' and to node2.
        Dim angle1 As Double = Node_Distance(nodeC, node1)
        Dim angle2 As Double = Node_Distance(nodeC, node2)
        Dim StartingAngle2 As Double = 0
        Dim EndingAngle As Double = 0
        Dim detvector As Double = 0
        Dim secondNodeA As New Node3D
        Dim secondNodeB As New Node3D
        ' The two branches differ only in which leg is shorter. Because both new points use the
        ' shorter distance, each stays within its own leg.
        If angle1 < angle2 Then
            detvector = angle1 * 4 / 5
            Dim seconddetvector As Double = angle2 * 4 / 5
            secondNodeB = CreateNodeForSmoothing(nodeC, node2, detvector)
            secondNodeA = CreateNodeForSmoothing(nodeC, node1, detvector)

            ' getCenter2 overwrites nodeC through ByRef with the intersection it computes. The
            ' corner appended below, and the one measured by CalculateCircleDiameterFrom3Points,
            ' is therefore the moved point. StartingAngle2 and EndingAngle receive getCenter2's
            ' two angle outputs.
            getCenter2(nodeC, secondNodeA, secondNodeB, node1, node2, StartingAngle2, EndingAngle)
            ' The result is compared with 2 × radius, a diameter. For nearly collinear points
            ' CalculateCircleDiameterFrom3Points returns 10^6, which passes for any radius up to
            ' 500,000.
            If CalculateCircleDiameterFrom3Points(secondNodeA, nodeC, secondNodeB) >= 2 * radius Then
                ' Shape 0 for the entry point and 1 for the corner and exit point;
                ' CalculateForInduvidualPoints reads this pattern when deciding whether the next
                ' corner may be rounded.
                Insubwayaligment.AddPoint(secondNodeA, 0)
                Insubwayaligment.AddPoint(nodeC, 1)
                Insubwayaligment.AddPoint(secondNodeB, 1)
            Else

                Insubwayaligment.AddPoint(secondNodeA, 0)
                Insubwayaligment.AddPoint(nodeC, 1)
                Insubwayaligment.AddPoint(secondNodeB, 1)

                ' Only the flag records the failure; the same three points were still appended
                ' above.
                Aligmentcanbesmoothed = False
            End If
            calculate3pointsForUnstableAngle = -1

        Else
            detvector = angle2 * 4 / 5
            Dim seconddetvector As Double = angle1 * 4 / 5
            secondNodeA = CreateNodeForSmoothing(nodeC, node1, detvector)
            secondNodeB = CreateNodeForSmoothing(nodeC, node2, detvector)

            getCenter2(nodeC, secondNodeA, secondNodeB, node1, node2, StartingAngle2, EndingAngle)
            If CalculateCircleDiameterFrom3Points(secondNodeA, nodeC, secondNodeB) >= 2 * radius Then
                Insubwayaligment.AddPoint(secondNodeA, 0)
                Insubwayaligment.AddPoint(nodeC, 1)
                Insubwayaligment.AddPoint(secondNodeB, 1)
            Else
                Insubwayaligment.AddPoint(secondNodeA, 0)
                Insubwayaligment.AddPoint(nodeC, 1)
                Insubwayaligment.AddPoint(secondNodeB, 1)

                Aligmentcanbesmoothed = False
            End If
            calculate3pointsForUnstableAngle = -1
        End If
    End Function
    ''' <summary>
    ''' Variant that also searches CalculatedAligment for points near the corner and builds a second
    ''' candidate arc from them. Before appending, it removes points from the output, and on some
    ''' paths from CalculatedAligment too, through changesubwaypoints. The primary candidate uses
    ''' the four-fifths construction and is moved with getCenter. If the primary fails the diameter
    ''' test, the second candidate is tried. If that also fails, its points are appended anyway with
    ''' Aligmentcanbesmoothed cleared. The return value is -1, or on some paths of the second branch
    ''' the index found in CalculatedAligment.
    ''' </summary>
    Friend Function calculate3pointsForUnstableAngle_UnderBuildings(ByRef Insubwayaligment As MOD_SubwayAlignment.SubwayAlignment, ByRef nodeC As Node3D, ByRef node1 As Node3D, ByRef node2 As Node3D, ByRef radius As Double, ByRef Thetamax1 As Double, ByRef StartingAngle As Double, ByRef Aligmentcanbesmoothed As Boolean, ByRef calcAlignmentIndex As Integer, ByRef CalculatedAligment As MOD_SubwayAlignment.SubwayAlignment)
        Dim x As New AlignmentNode
        Dim smoothingnode As New Node3D
        Dim angle1 As Double = Node_Distance(nodeC, node1)
        Dim angle2 As Double = Node_Distance(nodeC, node2)
        Dim detpoint As Double = 0
        Dim StartingsmoothingpointA As New Node3D
        Dim startingsmoothingpoint As New Node3D
        ' Branch where the leg toward node1 is shorter: detpoint is four fifths of that leg, and
        ' detpoint2 four fifths of the leg toward node2.
        If angle1 < angle2 Then
            detpoint = angle1 * 4 / 5
            Dim detpoint2 As Double = angle2 * 4 / 5
            startingsmoothingpoint = CreateNodeForSmoothing(nodeC, node2, detpoint)
            StartingsmoothingpointA = CreateNodeForSmoothing(nodeC, node1, detpoint)
            ' Built toward node1 at the longer-leg distance, which can lie past node1 when
            ' detpoint2 exceeds that leg; legs of 50 and 100 put it 80 along a 50 leg.
            Dim startingsmoothingpointB As Node3D = CreateNodeForSmoothing(nodeC, node1, detpoint2)
            Dim changecalcAlignmentIndex As Integer = -1
            Dim SecondSubwayAligment As SubwayAlignment = Insubwayaligment.Clone(True)
            SecondSubwayAligment.Points.Clear()

            ' Finds the first point of CalculatedAligment, counting from index 0, that lies within
            ' detpoint2 of the corner; the changecalcAlignmentIndex = -1 test stops later matches
            ' from overwriting it.
            For j = 0 To CalculatedAligment.Points.Count - 1
                If Node_Distance(CalculatedAligment.Points(j).Point, nodeC) < detpoint2 And changecalcAlignmentIndex = -1 Then
                    changecalcAlignmentIndex = j
                End If
            Next
            Dim middlenode_old As Node3D = nodeC.Clone
            Dim middlenode_old2 As Node3D = nodeC.Clone
            Dim nodesecond_old As Node3D = startingsmoothingpointB.Clone
            ' A match at index 1 or later lets the second candidate run toward Points(j - 1). A
            ' match at 0, or no match, builds the second candidate exactly like the primary one.
            If changecalcAlignmentIndex > 0 And changecalcAlignmentIndex < CalculatedAligment.Points.Count Then

                startingsmoothingpointB = CreateNodeForSmoothing(nodeC, node1, detpoint2)
                nodesecond_old = CreateNodeForSmoothing(nodeC, CalculatedAligment.Points(changecalcAlignmentIndex - 1).Point, detpoint2)
                getCenter(middlenode_old2, startingsmoothingpointB, nodesecond_old, node1, CalculatedAligment.Points(changecalcAlignmentIndex - 1).Point)


            Else
                startingsmoothingpointB = CreateNodeForSmoothing(nodeC, node1, detpoint)
                nodesecond_old = CreateNodeForSmoothing(nodeC, node2, detpoint)

                getCenter(middlenode_old2, startingsmoothingpointB, nodesecond_old, node1, node2)
            End If

            ' Primary candidate: getCenter moves middlenode_old, a clone of nodeC, between the
            ' entry and exit points built at the shorter-leg distance.
            getCenter(middlenode_old, StartingsmoothingpointA, startingsmoothingpoint, node1, node2)
            Dim detlength As Double = CalculateCircleDiameterFrom3Points(StartingsmoothingpointA, middlenode_old, startingsmoothingpoint)
            ' On success, points without shape 1 that lie closer to the new centre than the entry
            ' point are removed from both alignments before the three new points are appended.
            If detlength >= 2 * radius Then
                ' changesubwaypoints rebinds its ByRef argument to a new clone. After these calls,
                ' CalculatedAligment and Insubwayaligment, and any caller variables passed ByRef
                ' to them, refer to new objects, and the AddPoint calls below go to the new
                ' output.
                changesubwaypoints(CalculatedAligment, middlenode_old, StartingsmoothingpointA)
                changesubwaypoints(Insubwayaligment, middlenode_old, StartingsmoothingpointA)
                Insubwayaligment.AddPoint(StartingsmoothingpointA, 0)
                Insubwayaligment.AddPoint(middlenode_old, 1)
                Insubwayaligment.AddPoint(startingsmoothingpoint, 1)
            Else
                ' Fallback: the second candidate, whose far end is node2 or the point before the
                ' match found above.
                Dim detlength2 As Double = CalculateCircleDiameterFrom3Points(startingsmoothingpointB, middlenode_old2, nodesecond_old)
                If detlength2 >= 2 * radius Then
                    changesubwaypoints(CalculatedAligment, middlenode_old2, startingsmoothingpointB)
                    changesubwaypoints(Insubwayaligment, middlenode_old2, startingsmoothingpointB)
                    Insubwayaligment.AddPoint(startingsmoothingpointB, 0)
                    Insubwayaligment.AddPoint(middlenode_old2, 1)
                    Insubwayaligment.AddPoint(nodesecond_old, 1)
                Else
                    ' When both candidates fail, only the output is trimmed; CalculatedAligment
                    ' keeps its points and the flag is cleared.
                    changesubwaypoints(Insubwayaligment, middlenode_old2, startingsmoothingpointB)
                    Insubwayaligment.AddPoint(startingsmoothingpointB, 0)
                    Insubwayaligment.AddPoint(middlenode_old2, 1)
                    Insubwayaligment.AddPoint(nodesecond_old, 1)
                    Aligmentcanbesmoothed = False
                End If

            End If
            ' Returns -1 on every path of this branch, so a caller keeps its own index.
            calculate3pointsForUnstableAngle_UnderBuildings = -1
        Else

            ' Branch where the leg toward node2 is no longer than the leg toward node1: detpoint
            ' comes from the node2 leg and detpoint2 from the node1 leg.
            detpoint = angle2 * 4 / 5
            Dim detpoint2 As Double = angle1 * 4 / 5
            StartingsmoothingpointA = CreateNodeForSmoothing(nodeC, node1, detpoint)
            startingsmoothingpoint = CreateNodeForSmoothing(nodeC, node2, detpoint)
            Dim changecalcAlignmentIndex As Integer = -1
            ' Starts at node1's X and Y, the full leg length from nodeC, keeping nodeC's Z; both
            ' paths of the If below replace it.
            Dim nodethird_old As Node3D = CreateNodeForSmoothing(nodeC, node1, angle1)


            Dim calcIndex As Integer = calcAlignmentIndex
            ' Searches from the caller's index onward and stops at the first point within
            ' detpoint2 of the corner. It skips the final point so that Points(j + 1) stays valid
            ' below.
            For j = calcIndex To CalculatedAligment.Points.Count - 1
                If Node_Distance(CalculatedAligment.Points(j).Point, nodeC) < detpoint2 AndAlso j < CalculatedAligment.Points.Count - 1 Then
                    changecalcAlignmentIndex = j
                    Exit For
                End If
            Next
            Dim StartingsmoothingpointB As New Node3D

            Dim middlenode_old As Node3D = nodeC.Clone
            Dim middlenode_old2 As Node3D = nodeC.Clone
            ' No match (-1) or a match at 0 makes the second candidate identical to the primary;
            ' otherwise it runs from node1's side toward the point after the match.
            If changecalcAlignmentIndex < 1 Then
                nodethird_old = CreateNodeForSmoothing(nodeC, node1, detpoint)
                StartingsmoothingpointB = CreateNodeForSmoothing(nodeC, node2, detpoint)
                getCenter(middlenode_old2, StartingsmoothingpointA, startingsmoothingpoint, node1, node2)
            Else
                nodethird_old = CreateNodeForSmoothing(nodeC, node1, detpoint2)

                StartingsmoothingpointB = CreateNodeForSmoothing(nodeC, CalculatedAligment.Points(changecalcAlignmentIndex + 1).Point, detpoint2)
                getCenter(middlenode_old2, nodethird_old, StartingsmoothingpointB, node1, CalculatedAligment.Points(changecalcAlignmentIndex + 1).Point)
            End If
            Dim nodesecond_old As Node3D = CreateNodeForSmoothing(nodeC, node1, detpoint2)
            getCenter(middlenode_old, StartingsmoothingpointA, startingsmoothingpoint, node1, node2)

            Dim detlength As Double = CalculateCircleDiameterFrom3Points(StartingsmoothingpointA, middlenode_old, startingsmoothingpoint)

            ' Both outcomes trim the output around middlenode_old2, the second candidate's centre,
            ' with nodethird_old setting the trimming distance, even when the primary points are
            ' the ones appended. CalculatedAligment is not trimmed in this branch.
            If detlength >= 2 * radius Then
                changesubwaypoints(Insubwayaligment, middlenode_old2, nodethird_old)
                Insubwayaligment.AddPoint(StartingsmoothingpointA, 0)
                Insubwayaligment.AddPoint(middlenode_old, 1)
                Insubwayaligment.AddPoint(startingsmoothingpoint, 1)
                ' -1 tells the caller to keep its own index after the primary candidate succeeds.
                calculate3pointsForUnstableAngle_UnderBuildings = -1

            Else
                Dim detlength2 As Double = CalculateCircleDiameterFrom3Points(nodethird_old, middlenode_old2, StartingsmoothingpointB)

                If detlength2 >= 2 * radius Then
                    changesubwaypoints(Insubwayaligment, middlenode_old2, nodethird_old)
                    Insubwayaligment.AddPoint(nodethird_old, 0)
                    Insubwayaligment.AddPoint(middlenode_old2, 1)
                    Insubwayaligment.AddPoint(StartingsmoothingpointB, 1)
                    ' Returns the matched index. It is -1 or 0 when the second candidate was built
                    ' like the primary. A caller that uses a positive return as its new loop
                    ' index, as CalculateForInduvidualPoints does, would jump to it.
                    calculate3pointsForUnstableAngle_UnderBuildings = changecalcAlignmentIndex
                Else

                    changesubwaypoints(Insubwayaligment, middlenode_old2, nodethird_old)
                    Insubwayaligment.AddPoint(nodethird_old, 0)
                    Insubwayaligment.AddPoint(middlenode_old2, 1)
                    Insubwayaligment.AddPoint(StartingsmoothingpointB, 1)

                    ' When both candidates fail, the second candidate's points are still appended
                    ' and the output trimmed; only the flag and the returned index signal the
                    ' failure.
                    Aligmentcanbesmoothed = False
                    calculate3pointsForUnstableAngle_UnderBuildings = changecalcAlignmentIndex
                End If

            End If
        End If


    End Function

    ''' <summary>
    ''' Keeps a point when it lies farther from nodeCenter than nodeBefore does, or when its Shape
    ''' is 1; every other point is dropped, including one at exactly that distance. Example: centre
    ''' (0,0) and nodeBefore (3,4) give a limit of 5. A shape-0 point at (2,2), 2.83 away, is
    ''' removed, while (6,0) and any shape-1 point are kept. SubwayLine is then rebound to a
    ''' Clone(True) of the filtered copy, so the caller's ByRef variable ends up on a new object.
    ''' </summary>
    Friend Sub changesubwaypoints(ByRef SubwayLine As SubwayAlignment, ByRef nodeCenter As Node3D, ByRef nodeBefore As Node3D)
        Dim oldsubway As SubwayAlignment = SubwayLine.Clone(True)
        oldsubway.Points.Clear()

        For i = 0 To SubwayLine.Points.Count - 1
            If Node_Distance(SubwayLine.Points(i).Point, nodeCenter) > Node_Distance(nodeCenter, nodeBefore) Or SubwayLine.Points(i).Shape = 1 Then
                oldsubway.Points.Add(SubwayLine.Points(i))
            End If
        Next
        SubwayLine = oldsubway.Clone(True)
    End Sub
    ''' <summary>
    ''' Returns the chord from node1 to node3 scaled by π over the angle FindAngle_From3Points
    ''' reports for the three points, after that angle is reduced modulo π. Example: a chord of
    ''' 56.57 at an angle of π/2 gives 56.57 × 2 = 113.1, which passes the 2 × radius test for any
    ''' radius up to 56.5.
    ''' </summary>
    Friend Function CalculateCircleDiameterFrom3Points(ByRef node1 As Node3D, ByRef node2 As Node3D, ByRef node3 As Node3D) As Double
        Dim x1 As Double = node1.X
        Dim y1 As Double = node1.Y
        Dim x2 As Double = node2.X
        Dim y2 As Double = node2.Y
        Dim x3 As Double = node3.X
        Dim y3 As Double = node3.Y
        Dim Angle2 As Double = FindAngle_From3Points(node1, node2, node3)
        Dim Distance3 As Double = Node_Distance(node1, node3)
        ' Angles under 0.05 rad, negative ones included, return 10^6 at once instead of dividing
        ' by a near-zero angle.
        If Angle2 < 0.05 Then
            CalculateCircleDiameterFrom3Points = 10 ^ 6
        Else
            Dim angle1 As Double = Angle2 Mod (2 * Math.PI / 2)
            ' An angle that is a whole multiple of π leaves 0 after Mod. It is set to π, so the
            ' chord is returned unscaled.
            If angle1 = 0 Then
                angle1 = (2 * Math.PI / 2)
            End If
            ' Example: an angle of 3π/4 stays 3π/4 after Mod, so a chord of 30 becomes 30 × 4/3 =
            ' 40.
            Dim detlength As Double = Node_Distance(node1, node3) * (2 * Math.PI / 2) / angle1
            Dim mid1X As Double = (x1 + x2) / 2
            Dim mid1Y As Double = (y1 + y2) / 2
            Dim mid2X As Double = (x2 + x3) / 2
            Dim mid2Y As Double = (y2 + y3) / 2
            Dim slope1 As Double
            If node2.X - node1.X = 0 Then
                slope1 = Double.PositiveInfinity
            Else
                slope1 = (node2.Y - node1.Y) / (node2.X - node1.X)
            End If
            Dim slope2 As Double
            If node3.X - node2.X = 0 Then
                slope2 = Double.PositiveInfinity
            Else
                slope2 = (node3.Y - node2.Y) / (node3.X - node2.X)
            End If

            'find center
            Dim Center1 As New Node3D
            If slope1 = Double.PositiveInfinity Then
                Center1.X = mid1X
                Center1.Y = -slope2 * (Center1.X - mid2X) + mid2Y
            ElseIf slope2 = Double.PositiveInfinity Then
                Center1.X = mid2X
                Center1.Y = -slope1 * (Center1.X - mid1X) + mid1Y
            Else
                Center1.X = (slope1 * mid1X - slope2 * mid2X + mid2Y - mid1Y) / (slope1 - slope2)
                Center1.Y = -slope1 * (Center1.X - mid1X) + mid1Y
            End If
            Dim detX As Double = Math.Sqrt((x1 - Center1.X) ^ 2 + (y1 - Center1.Y) ^ 2)
            CalculateCircleDiameterFrom3Points = detlength
        End If


    End Function

    ''' <summary>
    ''' Moves nodeC to one of three candidate points built from it, each refined by getCenter2, and
    ''' chooses among them by the two measures getCenter2 reports. STheta and ETheta are the
    ''' directions of the lines at nodea and nodeB toward nodestart and NodeEnd. ArcPoints must
    ''' return at least two samples; otherwise smallerS and smallerE stay -1 and points(-1) is read.
    ''' </summary>
    Friend Sub getCenter(ByRef nodeC As Node3D, ByRef nodea As Node3D, ByRef nodeB As Node3D, ByRef nodestart As Node3D, ByRef NodeEnd As Node3D)
        Dim nodeA2 As Node3D = nodeC.Clone
        Dim nodeB3 As Node3D = nodeC.Clone
        Dim nodeC2 As Node3D = nodeC.Clone
        Dim points As List(Of Node3D) = SubwayAlignment.ArcPoints(nodea, nodeB, nodeC, 1, 60)

        'find points closer to x1 and x2 and find angle
        Dim STheta As Double = Nothing
        Dim ETheta As Double = Nothing
        ' Ordering the pair by distance from nodeC sets the sign of the direction:
        ' calculateangle(A, B) is the direction from B to A, so swapping the pair turns the result
        ' by π.
        If Node_Distance(nodestart, nodeC) > Node_Distance(nodea, nodeC) Then
            STheta = calculateangle(nodestart, nodea)
        Else
            STheta = calculateangle(nodea, nodestart)
        End If
        If Node_Distance(NodeEnd, nodeC) > Node_Distance(nodeB, nodeC) Then
            ETheta = calculateangle(nodeB, NodeEnd)
        Else
            ETheta = calculateangle(NodeEnd, nodeB)
        End If

        Dim smallerS As Integer = -1
        Dim smallerE As Integer = -1
        Dim CurrentSAngleDif As Double = -1
        Dim CurrentEAngleDif As Double = -1


        ' Every step between consecutive arc samples gets a direction. smallerS keeps the start
        ' index of the step closest to STheta, and smallerE the end index of the step closest to
        ' ETheta. The differences are plain absolute values with no wrap at ±π.
        For i = 1 To points.Count - 1
            Dim angle1 As Double = calculateangle(points(i - 1), points(i))
            Dim Angledif1 As Double = Math.Abs(STheta - angle1)
            Dim Angledif2 As Double = Math.Abs(ETheta - angle1)


            ' -1 means no value yet, so the first step always sets both best values.
            If Angledif1 < CurrentSAngleDif Or CurrentSAngleDif = -1 Then
                CurrentSAngleDif = Angledif1
                smallerS = (i - 1)

            End If
            If Angledif2 < CurrentEAngleDif Or CurrentEAngleDif = -1 Then
                CurrentEAngleDif = Angledif2
                smallerE = i
            End If
        Next
        Dim slope1 As Double = (nodeC.Y - points(smallerS).Y) / (nodeC.X - points(smallerS).X)
        Dim A1B1 As Double = nodea.Y - slope1 * nodea.X

        Dim slope2 As Double = (nodeC.Y - points(smallerE).Y) / (nodeC.X - points(smallerE).X)
        Dim A2B2 As Double = nodeB.Y - slope2 * nodeB.X
        'Find smaller point compared to X1
        Dim CalcNode As New Node3D
        If slope1 = slope2 Then
            CalcNode = nodeC.Clone
        Else
            CalcNode.X = (A2B2 - A1B1) / (slope1 - slope2)
            CalcNode.Y = slope1 * CalcNode.X + A1B1
        End If

        'find out if Center is at the top of at the bottom
        'does this by finding the distance from nodeC/Calcnode and other center points

        Dim nearpoints() As Double = {-1, -1, -1}
        Dim farpoints() As Double = {-1, -1, -1}
        ' nodeA2 and nodeB3 are both set to 2·nodeC − (nodea + nodeB), and nodeC2 to nodea + nodeB
        ' − nodeC, the mirror of nodeC through the midpoint of nodea and nodeB. Example: nodea
        ' (−40,0), nodeB (0,40) and nodeC (−10,10) give (20,−20) for the first two and (−30,30)
        ' for the third.
        nodeA2.X = -(nodea.X + nodeB.X) + 2 * nodeA2.X
        nodeA2.Y = -(nodea.Y + nodeB.Y) + 2 * nodeA2.Y
        ' getCenter2 moves each candidate in place through ByRef. It writes its best
        ' start-direction difference into nearpoints and its end direction ETheta into farpoints.
        getCenter2(nodeA2, nodea, nodeB, nodestart, NodeEnd, nearpoints(0), farpoints(0))
        nodeB3.X = -(nodea.X + nodeB.X) + 2 * nodeB3.X
        nodeB3.Y = -(nodea.Y + nodeB.Y) + 2 * nodeB3.Y
        getCenter2(nodeB3, nodea, nodeB, nodestart, NodeEnd, nearpoints(1), farpoints(1))
        nodeC2.X = nodea.X + nodeB.X - nodeC2.X
        nodeC2.Y = nodea.Y + nodeB.Y - nodeC2.Y
        getCenter2(nodeC2, nodea, nodeB, nodestart, NodeEnd, nearpoints(2), farpoints(2))

        ' farindex ends as the last index i whose sum is below at least one other sum. For sums 1,
        ' 2 and 3, it is set to 0 and then to 1, because 2 < 3, and it stays 1. If all three sums
        ' are equal it stays -1, no Case below matches, and nodeC keeps the value passed in.
        Dim farindex As Integer = -1
        For i = 0 To 2
            For j = 0 To 2
                If Math.Abs(farpoints(i)) + Math.Abs(nearpoints(i)) < Math.Abs(farpoints(j)) + Math.Abs(nearpoints(j)) Then
                    farindex = i
                End If
            Next
        Next
        ' The chosen, already refined candidate replaces nodeC through ByRef, so a caller's
        ' variable such as middlenode_old in the _UnderBuildings helper now holds it.
        Select Case farindex
            Case 0
                nodeC = nodeA2.Clone
                Exit Sub
            Case 1
                nodeC = nodeB3.Clone
                Exit Sub
            Case 2
                nodeC = nodeC2.Clone
                Exit Sub
        End Select


    End Sub
    ''' <summary>
    ''' Finds the arc step whose direction best matches the line at each end. It then intersects a
    ''' line through nodea, sloped from nodeC toward the matched start sample, with a line through
    ''' nodeB, sloped from nodeC toward the matched end sample. The intersection replaces nodeC
    ''' through ByRef. SAngledif receives the best start difference, and EAngledif receives ETheta
    ''' itself. Parallel lines leave nodeC at its old position. A zero X difference in a slope gives
    ''' an infinite or NaN slope under floating-point division, not an exception.
    ''' </summary>
    Friend Sub getCenter2(ByRef nodeC As Node3D, ByRef nodea As Node3D, ByRef nodeB As Node3D, ByRef nodestart As Node3D, ByRef NodeEnd As Node3D, ByRef SAngledif As Double, ByRef EAngledif As Double)
        Dim nodeA2 As Node3D = nodeC.Clone
        Dim nodeB3 As Node3D = nodeC.Clone
        Dim nodeC2 As Node3D = nodeC.Clone
        Dim points As List(Of Node3D) = SubwayAlignment.ArcPoints(nodea, nodeB, nodeC, 1, 60)

        'find points closer to x1 and x2 and find angle
        Dim STheta As Double = Nothing
        Dim ETheta As Double = Nothing
        If Node_Distance(nodestart, nodeC) > Node_Distance(nodea, nodeC) Then
            STheta = calculateangle(nodestart, nodea)
        Else
            STheta = calculateangle(nodea, nodestart)
        End If
        If Node_Distance(NodeEnd, nodeC) > Node_Distance(nodeB, nodeC) Then
            ETheta = calculateangle(nodeB, NodeEnd)
        Else
            ETheta = calculateangle(NodeEnd, nodeB)
        End If

        Dim smallerS As Integer = -1
        Dim smallerE As Integer = -1
        Dim CurrentSAngleDif As Double = -1
        Dim CurrentEAngleDif As Double = -1


        For i = 1 To points.Count - 1
            Dim angle1 As Double = calculateangle(points(i - 1), points(i))
            Dim Angledif1 As Double = Math.Abs(STheta - angle1)
            Dim Angledif2 As Double = Math.Abs(ETheta - angle1)


            If Angledif1 < CurrentSAngleDif Or CurrentSAngleDif = -1 Then
                CurrentSAngleDif = Angledif1
                smallerS = (i - 1)

            End If
            If Angledif2 < CurrentEAngleDif Or CurrentEAngleDif = -1 Then
                CurrentEAngleDif = Angledif2
                smallerE = i
            End If
        Next
        SAngledif = CurrentSAngleDif
        EAngledif = ETheta
        Dim slope1 As Double = (nodeC.Y - points(smallerS).Y) / (nodeC.X - points(smallerS).X)
        Dim A1B1 As Double = nodea.Y - slope1 * nodea.X

        Dim slope2 As Double = (nodeC.Y - points(smallerE).Y) / (nodeC.X - points(smallerE).X)
        Dim A2B2 As Double = nodeB.Y - slope2 * nodeB.X
        'Find smaller point compared to X1
        Dim CalcNode As New Node3D
        If slope1 = slope2 Then
            CalcNode = nodeC.Clone
        Else
            ' Solves slope1·x + A1B1 = slope2·x + A2B2. Example: slopes 1 and −1 with intercepts 0
            ' and 4 give x = (4 − 0) / (1 + 1) = 2 and y = 2.
            CalcNode.X = (A2B2 - A1B1) / (slope1 - slope2)
            CalcNode.Y = slope1 * CalcNode.X + A1B1
        End If

        nodeC = CalcNode.Clone

    End Sub
    ''' <summary>
    ''' Returns a copy of nodeC moved by distance toward NodeChange, since
    ''' calculateangle(NodeChange, nodeC) is the direction from nodeC to NodeChange. Example: nodeC
    ''' (0,0), NodeChange (30,40) and distance 10 give (6,8). The distance is not capped at the
    ''' segment length, and Z stays that of nodeC.
    ''' </summary>
    Friend Function CreateNodeForSmoothing(ByRef nodeC As Node3D, ByRef NodeChange As Node3D, ByRef distance As Double) As Node3D
        Dim length As Double = Node_Distance(nodeC, NodeChange)
        Dim anglecalc As Double = calculateangle(NodeChange, nodeC)
        Dim CalcVector As Node3D = GetVectors(distance, anglecalc)
        Dim SmoothingNode As Node3D = nodeC.Clone
        SmoothingNode.X += CalcVector.X
        SmoothingNode.Y += CalcVector.Y

        Return SmoothingNode
    End Function
    ''' <summary>
    ''' With the defaults TrainVelocity 35, GravitationalPull 9.81 and Radius 100: 35² = 1225, 1225
    ''' / 981 ≈ 1.249, and atan gives about 0.895 rad. Radius is read in whatever unit the dialog
    ''' currently shows.
    ''' </summary>
    Friend Sub calculateThetaMax()
        Thetamax = Math.Atan(TrainVelocity ^ 2 / (GravitationalPull * Radius))
    End Sub
    ''' <summary>
    ''' Same three passes as CalculateAllAngles, but on the alignment and radius passed in and with
    ''' no messages. The parameters shadow the form fields, and the flag and result are locals, so
    ''' the form's state is left alone. A failing corner is still copied and the loop goes on, but
    ''' the whole result is then dropped and Nothing is returned; otherwise the new alignment is
    ''' returned.
    ''' </summary>
    Friend Function CalculateAllAnglesCalled(ByRef Radius As Double, ByRef subwayalignmentA As MOD_SubwayAlignment.SubwayAlignment)
        ' This local shadows the form's calculationfailed, so calls from outside the dialog do not
        ' set the form's field.
        Dim calculationfailed As Boolean = False
        ' The output starts as a Clone(True) of the input with Multiplier 10, and its points are
        ' cleared right after.
        Dim subwayalignmentB As MOD_SubwayAlignment.SubwayAlignment = subwayalignmentA.Clone(True)
        subwayalignmentB.Multiplier = 10

        subwayalignmentB.Points.Clear()
        subwayalignmentB.Points.Add(subwayalignmentA.Points(0).Clone)
        If subwayalignmentA.Points.Count > 1 Then

            Dim angleX1 As Double = calculateangle(subwayalignmentA.Points(0).Point, subwayalignmentA.Points(1).Point)

            Dim angle2 As Double = 0.0
            Dim AngleDif As Double = 0.0

            Dim DetC As Double
            Dim detA As Double
            Dim detB As Double


            For i = 1 To subwayalignmentA.Points.Count - 1
                ' The last point and any point that already carries a TAG are copied without
                ' rounding; the tags written below are what the two later passes look for.
                If i < subwayalignmentA.Points.Count - 1 And subwayalignmentA.Points(i).Point.TAG = "" Then
                    If (subwayalignmentA.Points(i).Shape = 0 And (subwayalignmentA.Points(i - 1).Shape = 0)) Or (subwayalignmentA.Points(i).Shape = 0 And subwayalignmentA.Points(i + 1).Shape = 0) Then
                        detA = Math.Sqrt((subwayalignmentA.Points(i - 1).Point.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (subwayalignmentA.Points(i - 1).Point.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                        detB = Math.Sqrt((subwayalignmentA.Points(i + 1).Point.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (subwayalignmentA.Points(i + 1).Point.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                        DetC = GetDet2(subwayalignmentA.Points(i).Point, subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point)
                        angleX1 = calculateangle(subwayalignmentA.Points(i - 1).Point, subwayalignmentA.Points(i).Point)
                        angle2 = calculateangle(subwayalignmentA.Points(i + 1).Point, subwayalignmentA.Points(i).Point)
                        AngleDif = angle2 - angleX1
                        If angleX1 <> angle2 Then
                            Dim detangle As Double = 0.0

                            Dim Angle1R As Double = Math.PI - AngleDif

                            detangle = GetDet(Angle1R, 2 * Radius)
                            ' No message is built here; the flag only decides the return value at
                            ' the end.
                            If detangle > detA Or detangle > detB Or detangle > DetC Then
                                calculationfailed = True
                                GoTo 100

                            Else
                                Dim NodeX1 As Node3D = GetCoords(subwayalignmentA.Points(i).Point, detangle, angleX1)
                                Dim NodeX2 As Node3D = GetCoords(subwayalignmentA.Points(i).Point, detangle, angle2)
                                NodeX1.Z = (subwayalignmentA.Points(i).Point.Z + subwayalignmentA.Points(i - 1).Point.Z) / 2
                                NodeX2.Z = (subwayalignmentA.Points(i).Point.Z + subwayalignmentA.Points(i + 1).Point.Z) / 2
                                Dim P1 As Node3D = subwayalignmentA.Points(i).Point.Clone
                                Dim dettwo = Math.Sqrt((NodeX1.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (NodeX1.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                                Dim dettwo2 = Math.Sqrt((NodeX2.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (NodeX2.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                                Dim slope As Double = (NodeX1.Y - P1.Y) / (NodeX1.X - P1.X) * -1
                                Dim slope2 As Double = (NodeX2.Y - P1.Y) / (NodeX2.X - P1.X) * -1
                                Dim angle1 As Double = NodeX1.Y - slope * NodeX1.X
                                Dim newx As Double = (NodeX2.Y - slope * NodeX2.X - angle1) / (slope - slope2)
                                Dim newy As Double = slope * newx + angle1
                                Dim detthree As Double = Math.Sqrt((newx - NodeX1.X) ^ 2 + (newy - NodeX1.Y) ^ 2)
                                Dim detthree2 As Double = Math.Sqrt((newx - NodeX2.X) ^ 2 + (newy - NodeX2.Y) ^ 2)
                                Dim NodeC As New Node3D
                                Dim NodeO As New Node3D
                                NodeC.X = (NodeX1.X + NodeX2.X) / 2
                                NodeC.Y = (NodeX1.Y + NodeX2.Y) / 2
                                NodeO.X = newx
                                NodeO.Y = newy
                                Dim NodeI As Node3D = subwayalignmentA.Points(i).Point.Clone
                                For s = 1 To 3
                                    subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                                Next
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Point = NodeX1
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point = subwayalignmentA.Points(i).Point.Clone
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point = NodeX2
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Shape = 1
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Shape = subwayalignmentA.Points(i).Shape
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Shape = 1
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point.TAG = "ChangedPoint"
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Point.TAG = "AddedPoint"
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point.TAG = "AddedPoint"
                            End If
                        Else
                            subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)

                        End If
                    ElseIf subwayalignmentA.Points(i).Shape = 1 And subwayalignmentA.Points(i + 1).Shape = 0 Then

                        detA = Math.Sqrt((subwayalignmentA.Points(i - 1).Point.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (subwayalignmentA.Points(i - 1).Point.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                        detB = Math.Sqrt((subwayalignmentA.Points(i + 1).Point.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (subwayalignmentA.Points(i + 1).Point.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                        angleX1 = calculateangle(subwayalignmentA.Points(i - 1).Point, subwayalignmentA.Points(i).Point)
                        angle2 = calculateangle(subwayalignmentA.Points(i + 1).Point, subwayalignmentA.Points(i).Point)
                        AngleDif = angle2 - angleX1
                        If angleX1 <> angle2 Then
                            Dim detangle As Double = 0.0

                            Dim Angle1R As Double = Math.PI - AngleDif

                            detangle = GetDet(Angle1R, 2 * Radius)

                            If detangle > detA Or detangle > detB Then
                                calculationfailed = True
                                GoTo 100
                            Else
                                Dim NodeX1 As Node3D = GetCoords(subwayalignmentA.Points(i).Point, detangle, angleX1)
                                Dim NodeX2 As Node3D = GetCoords(subwayalignmentA.Points(i).Point, detangle, angle2)
                                Dim P1 As Node3D = subwayalignmentA.Points(i).Point.Clone
                                NodeX1.Z = (subwayalignmentA.Points(i).Point.Z + subwayalignmentA.Points(i - 1).Point.Z) / 2
                                NodeX2.Z = (subwayalignmentA.Points(i).Point.Z + subwayalignmentA.Points(i + 1).Point.Z) / 2

                                Dim dettwo = Math.Sqrt((NodeX1.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (NodeX1.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                                Dim dettwo2 = Math.Sqrt((NodeX2.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (NodeX2.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                                Dim slope As Double = (NodeX1.Y - P1.Y) / (NodeX1.X - P1.X) * -1
                                Dim slope2 As Double = (NodeX2.Y - P1.Y) / (NodeX2.X - P1.X) * -1
                                Dim angle1 As Double = NodeX1.Y - slope * NodeX1.X
                                Dim newx As Double = (NodeX2.Y - slope * NodeX2.X - angle1) / (slope - slope2)
                                Dim newy As Double = slope * newx + angle1
                                Dim detthree As Double = Math.Sqrt((newx - NodeX1.X) ^ 2 + (newy - NodeX1.Y) ^ 2)
                                Dim detthree2 As Double = Math.Sqrt((newx - NodeX2.X) ^ 2 + (newy - NodeX2.Y) ^ 2)
                                Dim NodeC As New Node3D
                                Dim NodeO As New Node3D
                                NodeC.X = (NodeX1.X + NodeX2.X) / 2
                                NodeC.Y = (NodeX1.Y + NodeX2.Y) / 2
                                NodeO.X = newx
                                NodeO.Y = newy
                                Dim NodeI As Node3D = subwayalignmentA.Points(i).Point.Clone


                                Dim Aligment1 As List(Of Node3D) = Nothing
                                Dim Aligment2 As New List(Of Node3D)
                                If i >= 2 Then Aligment1 = SubwayAlignment.ArcPoints(subwayalignmentA.Points(i - 2).Point, subwayalignmentA.Points(i).Point, subwayalignmentA.Points(i - 1).Point, 1, 20)
                                If Aligment1 IsNot Nothing Then
                                    Aligment2 = SubwayAlignment.ArcPoints(Aligment1(Aligment1.Count - 3), NodeX2, subwayalignmentA.Points(i).Point, 1, 20)
                                    Dim angle1stsmoothed As Double = GetDet2(Aligment1(Aligment1.Count - 3), subwayalignmentA.Points(i).Point)
                                    Dim angle1stsmoothedline As Double = GetDet2(subwayalignmentA.Points(i).Point, NodeX2)
                                    Dim angle2ndsmoothedline As Double = GetDet2(subwayalignmentA.Points(i).Point, subwayalignmentA.Points(i - 1).Point)
                                    Dim angle3rdsmoothedline As Double = GetDet2(subwayalignmentA.Points(i).Point, subwayalignmentA.Points(i + 1).Point)
                                    If angle1stsmoothed < angle2ndsmoothedline And angle1stsmoothedline > angle3rdsmoothedline Then
                                        If Aligment2 IsNot Nothing Then
                                            Dim indexcopy As Integer = (Aligment2.Count - 1) / 2
                                            For s = 1 To 3
                                                subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                                            Next
                                            subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point = Aligment2(indexcopy)
                                        Else
                                            For s = 1 To 3
                                                subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                                            Next
                                            subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point = subwayalignmentA.Points(i).Point.Clone
                                        End If
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Point = Aligment1(Aligment1.Count - 3)
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point = NodeX2
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Shape = 0
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Shape = subwayalignmentA.Points(i).Shape
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Shape = 1
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point.TAG = "ChangedPoint2"
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Point.TAG = "AddedPoint"
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point.TAG = "AddedPoint"
                                    Else
                                        For s = 1 To 2
                                            subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                                        Next
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point = subwayalignmentA.Points(i).Point.Clone
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point = NodeX2
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Shape = 1
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Shape = 1
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point.TAG = "ChangedPoint2"
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point.TAG = "AddedPoint"

                                    End If
                                Else
                                    subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)

                                End If

                            End If
                        End If

                    Else
100:
                        subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                    End If
                Else

                    subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)

                End If


            Next

        End If
        ' Moves each ChangedPoint corner to where lines through its two neighbours cross, as in
        ' CalculateAllAngles. It runs before the ChangedPoint2 pass.
        For j = 2 To subwayalignmentB.Points.Count - 3
            If subwayalignmentB.Points(j).Point.TAG = "ChangedPoint" Then
                Dim Angle1 As Double = 0.0
                Dim angle2 As Double = 0.0
                Dim Angle3 As Double = 0.0
                Angle1 = calculateangle(subwayalignmentB.Points(j - 1).Point, subwayalignmentB.Points(j - 2).Point)
                Angle3 = calculateangle(subwayalignmentB.Points(j + 2).Point, subwayalignmentB.Points(j + 1).Point)
                Dim IntedangleA As Double = 500
                Dim IntedangleB As Double = 500
                Dim dangleA1 As New Node3D
                Dim dangleB1 As New Node3D
                Dim PtsArc As New List(Of Node3D)
                PtsArc = SubwayAlignment.ArcPoints(subwayalignmentB.Points(j - 1).Point, subwayalignmentB.Points(j + 1).Point, subwayalignmentB.Points(j).Point, 1, 20)
                If PtsArc IsNot Nothing Then

                    For k = 1 To PtsArc.Count - 1
                        angle2 = calculateangle(PtsArc(k), PtsArc(k - 1))
                        If Math.Abs(angle2 - Angle1) < IntedangleA Then
                            IntedangleA = Math.Abs(angle2 - Angle1)
                            dangleA1 = PtsArc(k)
                            If IntedangleA > 0.1 Then
                                dangleA1 = subwayalignmentB.Points(j - 1).Point.Clone
                            End If

                        End If
                        If Math.Abs(angle2 - Angle3) < IntedangleB Then
                            IntedangleB = Math.Abs(angle2 - Angle3)
                            dangleB1 = PtsArc(k - 1)
                            If IntedangleB > 0.1 Then
                                dangleB1 = subwayalignmentB.Points(j + 1).Point.Clone
                            End If
                        End If
                    Next

                    Dim PointA As Node3D = subwayalignmentB.Points(j - 1).Point
                    Dim PointB As Node3D = subwayalignmentB.Points(j + 1).Point
                    Dim slope1 As Double = (dangleA1.Y - subwayalignmentB.Points(j).Point.Y) / (dangleA1.X - subwayalignmentB.Points(j).Point.X)
                    Dim slope1C As Double = (dangleB1.Y - subwayalignmentB.Points(j).Point.Y) / (dangleB1.X - subwayalignmentB.Points(j).Point.X)
                    Dim detA1 As Double = PointA.Y - slope1 * PointA.X
                    Dim detC1 As Double = PointB.Y - slope1C * PointB.X
                    Dim x As Double = -(detA1 - detC1) / (slope1 - slope1C)
                    Dim y As Double = slope1 * x + detA1
                    If Double.IsNaN(y) = False Then
                        subwayalignmentB.Points(j).Point.X = x
                        subwayalignmentB.Points(j).Point.Y = y

                    End If
                End If




            End If
        Next
        ' Third pass, the same as in CalculateAllAngles, for corners tagged ChangedPoint2.
        For i = 3 To subwayalignmentB.Points.Count - 4
            If subwayalignmentB.Points(i).Point.TAG = "ChangedPoint2" Then
                If subwayalignmentB.Points(i + 1).Shape = 0 Then
                    Dim Aligment1 As New List(Of Node3D)
                    Aligment1 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i - 1).Point, subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i).Point, 1, 20)
                    Dim Aligment2 As New List(Of Node3D)
                    Aligment2 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i - 3).Point, subwayalignmentB.Points(i - 1).Point, subwayalignmentB.Points(i - 2).Point, 1, 20)
                    Dim angle1 As Double = 0.0
                    Dim angle2 As Double = 0.0
                    Dim Angle3 As Double = 0.0
                    angle1 = calculateangle(Aligment2(Aligment2.Count - 1), Aligment2(Aligment2.Count - 2))
                    Angle3 = calculateangle(subwayalignmentB.Points(i + 2).Point, subwayalignmentB.Points(i + 1).Point)
                    Dim IntedangleA As Double = 500
                    Dim IntedangleB As Double = 500
                    Dim dangleA1 As New Node3D
                    Dim dangleB1 As New Node3D
                    If Aligment1 IsNot Nothing Then

                        For g = 1 To Aligment1.Count - 1
                            angle2 = calculateangle(Aligment1(g), Aligment1(g - 1))
                            If Math.Abs(angle2 - angle1) < IntedangleA Then
                                IntedangleA = Math.Abs(angle2 - angle1)
                                dangleA1 = Aligment1(g)
                                If IntedangleA > 0.1 Then
                                    dangleA1 = subwayalignmentB.Points(i - 1).Point
                                End If

                            End If
                            If Math.Abs(angle2 - Angle3) < IntedangleB Then
                                IntedangleB = Math.Abs(angle2 - Angle3)
                                dangleB1 = Aligment1(g - 1)
                                If IntedangleB > 0.1 Then
                                    dangleB1 = subwayalignmentB.Points(i + 1).Point
                                End If
                            End If
                        Next
                        Dim PointA As Node3D = subwayalignmentB.Points(i - 1).Point.Clone
                        Dim PointB As Node3D = subwayalignmentB.Points(i + 1).Point.Clone
                        Dim slope1 As Double = (dangleA1.Y - subwayalignmentB.Points(i).Point.Y) / (dangleA1.X - subwayalignmentB.Points(i).Point.X)
                        Dim slope1C As Double = (dangleB1.Y - subwayalignmentB.Points(i).Point.Y) / (dangleB1.X - subwayalignmentB.Points(i).Point.X)
                        Dim detA1 As Double = PointA.Y - slope1 * PointA.X
                        Dim detC1 As Double = PointB.Y - slope1C * PointB.X
                        Dim x As Double = -(detA1 - detC1) / (slope1 - slope1C)
                        Dim y As Double = slope1 * x + detA1
                        Dim NodeC As New Node3D
                        NodeC.X = x
                        NodeC.Y = y
                        Dim insertcheck3 As Double = GetDet2(NodeC, subwayalignmentB.Points(i).Point)
                        Dim smalldet1 As Double = GetDet2(subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i - 1).Point)

                        If Double.IsNaN(y) = False AndAlso insertcheck3 < smalldet1 Then
                            subwayalignmentB.Points(i).Point.X = x
                            subwayalignmentB.Points(i).Point.Y = y
                        End If
                    End If

                Else
                    Dim Aligment1 As New List(Of Node3D)
                    Aligment1 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i - 1).Point, subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i).Point, 1, 20)
                    Dim Aligment2 As New List(Of Node3D)
                    Aligment2 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i - 3).Point, subwayalignmentB.Points(i - 1).Point, subwayalignmentB.Points(i - 2).Point, 1, 20)
                    Dim Aligment3 As New List(Of Node3D)
                    Aligment3 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i + 3).Point, subwayalignmentB.Points(i + 2).Point, 1, 20)
                    Dim angle1 As Double = 0.0
                    Dim angle1stm As Double = 0.0
                    Dim angle2 As Double = 0.0
                    angle1 = calculateangle(Aligment2(Aligment2.Count - 1), Aligment2(Aligment2.Count - 2))
                    angle2 = calculateangle(Aligment3(1), Aligment3(0))

                    Dim IntedangleA As Double = 500
                    Dim IntedangleB As Double = 500
                    Dim dangleA1 As New Node3D
                    Dim dangleB1 As New Node3D
                    If Aligment1 IsNot Nothing Then

                        For g = 1 To Aligment1.Count - 1
                            angle1stm = calculateangle(Aligment1(g), Aligment1(g - 1))
                            If Math.Abs(angle1stm - angle1) < IntedangleA Then
                                IntedangleA = Math.Abs(angle1stm - angle1)
                                dangleA1 = Aligment1(g)
                                If IntedangleA > 0.1 Then
                                    dangleA1 = subwayalignmentB.Points(i - 1).Point
                                End If

                            End If
                            If Math.Abs(angle1stm - angle2) < IntedangleB Then
                                IntedangleB = Math.Abs(angle1stm - angle2)
                                dangleB1 = Aligment1(g - 1)
                                If IntedangleB > 0.1 Then
                                    dangleB1 = subwayalignmentB.Points(i + 1).Point
                                End If
                            End If
                        Next
                        Dim PointA As Node3D = subwayalignmentB.Points(i - 1).Point.Clone
                        Dim PointB As Node3D = subwayalignmentB.Points(i + 1).Point.Clone
                        Dim slope1 As Double = (dangleA1.Y - subwayalignmentB.Points(i).Point.Y) / (dangleA1.X - subwayalignmentB.Points(i).Point.X)
                        Dim slope1C As Double = (dangleB1.Y - subwayalignmentB.Points(i).Point.Y) / (dangleB1.X - subwayalignmentB.Points(i).Point.X)
                        Dim detA1 As Double = PointA.Y - slope1 * PointA.X
                        Dim detC1 As Double = PointB.Y - slope1C * PointB.X
                        Dim x As Double = -(detA1 - detC1) / (slope1 - slope1C)
                        Dim y As Double = slope1 * x + detA1
                        Dim NodeC As New Node3D
                        NodeC.X = x
                        NodeC.Y = y
                        Dim insertcheck3 As Double = GetDet2(NodeC, subwayalignmentB.Points(i).Point)
                        Dim smalldet1 As Double = GetDet2(subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i - 1).Point)
                        If Double.IsNaN(y) = False AndAlso insertcheck3 < smalldet1 Then
                            subwayalignmentB.Points(i).Point.X = x
                            subwayalignmentB.Points(i).Point.Y = y

                        End If
                    End If

                End If
            End If

        Next
        ' Nothing is returned on failure even though subwayalignmentB was fully built, so callers
        ' must check for Nothing before using the result.
        If calculationfailed Then
            CalculateAllAnglesCalled = Nothing
        Else
            CalculateAllAnglesCalled = subwayalignmentB
        End If
    End Function
    ''' <summary>
    ''' Builds subwayalignmentB from subwayalignmentA in three passes. The first walks the points.
    ''' An interior shape-0 point next to another shape-0 point becomes an entry point, the corner
    ''' tagged ChangedPoint, and an exit point. A shape-1 point followed by shape 0 gains an exit
    ''' point and the ChangedPoint2 tag. Everything else is copied. The second and third passes move
    ''' the tagged corners so each arc lines up with the neighbouring directions. A corner whose
    ''' offset does not fit is copied and sets calculationfailed, and the user is asked at the end.
    ''' </summary>
    Friend Sub CalculateAllAngles()
        CalculationString = "The Subway line has been smoothed successfully !"
        ' Rebuilt from a fresh clone on every run, so results from an earlier OK do not pile up;
        ' Multiplier 10 is set on the output only.
        subwayalignmentB = subwayalignmentA.Clone(True)
        subwayalignmentB.Multiplier = 10

        subwayalignmentB.Points.Clear()
        ' Needs at least one point; the first point is always copied unchanged.
        subwayalignmentB.Points.Add(subwayalignmentA.Points(0).Clone)
        If subwayalignmentA.Points.Count > 1 Then

            Dim angleX1 As Double = calculateangle(subwayalignmentA.Points(0).Point, subwayalignmentA.Points(1).Point)

            Dim angle2 As Double = 0.0
            Dim AngleDif As Double = 0.0

            Dim DetC As Double
            Dim detA As Double
            Dim detB As Double


            For i = 1 To subwayalignmentA.Points.Count - 1
                ' Only interior, untagged points are examined. Points carrying tags such as
                ' AddedPoint or ChangedPoint pass through unchanged, as does the final point.
                If i < subwayalignmentA.Points.Count - 1 And subwayalignmentA.Points(i).Point.TAG = "" Then
                    ' A shape-0 point with a shape-0 neighbour on at least one side gets the
                    ' entry/corner/exit treatment. A shape-1 point followed by shape 0 goes to the
                    ' ElseIf below, and everything else is copied at label 100.
                    If (subwayalignmentA.Points(i).Shape = 0 And (subwayalignmentA.Points(i - 1).Shape = 0)) Or (subwayalignmentA.Points(i).Shape = 0 And subwayalignmentA.Points(i + 1).Shape = 0) Then
                        detA = Math.Sqrt((subwayalignmentA.Points(i - 1).Point.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (subwayalignmentA.Points(i - 1).Point.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                        detB = Math.Sqrt((subwayalignmentA.Points(i + 1).Point.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (subwayalignmentA.Points(i + 1).Point.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                        ' DetC is the distance back to the last point already emitted, which after
                        ' a rounded neighbour is that neighbour's exit point. The offset must fit
                        ' within it too, so the new entry point lies no farther from the corner
                        ' than that point.
                        DetC = GetDet2(subwayalignmentA.Points(i).Point, subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point)
                        ' Both directions point away from the corner. calculateangle(A, B) is the
                        ' direction from B to A, so angleX1 aims at the previous point and angle2
                        ' at the next one.
                        angleX1 = calculateangle(subwayalignmentA.Points(i - 1).Point, subwayalignmentA.Points(i).Point)
                        angle2 = calculateangle(subwayalignmentA.Points(i + 1).Point, subwayalignmentA.Points(i).Point)
                        AngleDif = angle2 - angleX1
                        ' Equal directions mean the path folds straight back on itself; such a
                        ' point is copied.
                        If angleX1 <> angle2 Then
                            Dim detangle As Double = 0.0

                            ' Only cos(Angle1R) reaches GetDet, so the sign of AngleDif and any
                            ' wrap by 2π give the same offset; left and right turns are treated
                            ' alike.
                            Dim Angle1R As Double = Math.PI - AngleDif

                            ' GetDet returns the chord of a circle of radius 2 × Radius for this
                            ' angle, 4·Radius·|sin(Angle1R/2)|. Example: prev (−100,0), corner
                            ' (0,0) and next (0,100) give angleX1 = π, angle2 = π/2 and Angle1R =
                            ' 3π/2. For Radius 10 the offset is 40 × 0.707 ≈ 28.3. For Radius 50
                            ' it is ≈ 141.4, longer than the 100-long legs, so the corner fails.
                            detangle = GetDet(Angle1R, 2 * Radius)
                            ' Fails when the offset exceeds either leg or the distance back to the
                            ' last emitted point. The corner is then copied at label 100 and the
                            ' loop moves on, so one failure does not end the run.
                            If detangle > detA Or detangle > detB Or detangle > DetC Then
                                CalculationString = "There was an error in the calculation please note :" + vbNewLine
                                CalculationString += "‣The Minimum Radius would have to be smaller" + vbNewLine
                                CalculationString += "‣The Distance between turning points is not enough" + vbNewLine
                                CalculationString += "Would you like to continue calculations?"
                                calculationfailed = True
                                GoTo 100

                            Else
                                ' NodeX1 and NodeX2 lie at the offset along the legs toward the
                                ' previous and next point, (−28.3, 0) and (0, 28.3) in the example
                                ' above. Their Z is then set to the mid-height of each leg.
                                Dim NodeX1 As Node3D = GetCoords(subwayalignmentA.Points(i).Point, detangle, angleX1)
                                Dim NodeX2 As Node3D = GetCoords(subwayalignmentA.Points(i).Point, detangle, angle2)
                                NodeX1.Z = (subwayalignmentA.Points(i).Point.Z + subwayalignmentA.Points(i - 1).Point.Z) / 2
                                NodeX2.Z = (subwayalignmentA.Points(i).Point.Z + subwayalignmentA.Points(i + 1).Point.Z) / 2
                                Dim P1 As Node3D = subwayalignmentA.Points(i).Point.Clone
                                Dim dettwo = Math.Sqrt((NodeX1.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (NodeX1.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                                Dim dettwo2 = Math.Sqrt((NodeX2.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (NodeX2.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                                Dim slope As Double = (NodeX1.Y - P1.Y) / (NodeX1.X - P1.X) * -1
                                Dim slope2 As Double = (NodeX2.Y - P1.Y) / (NodeX2.X - P1.X) * -1
                                Dim angle1 As Double = NodeX1.Y - slope * NodeX1.X
                                Dim newx As Double = (NodeX2.Y - slope * NodeX2.X - angle1) / (slope - slope2)
                                Dim newy As Double = slope * newx + angle1
                                Dim detthree As Double = Math.Sqrt((newx - NodeX1.X) ^ 2 + (newy - NodeX1.Y) ^ 2)
                                Dim detthree2 As Double = Math.Sqrt((newx - NodeX2.X) ^ 2 + (newy - NodeX2.Y) ^ 2)
                                Dim NodeC As New Node3D
                                Dim NodeO As New Node3D
                                NodeC.X = (NodeX1.X + NodeX2.X) / 2
                                NodeC.Y = (NodeX1.Y + NodeX2.Y) / 2
                                NodeO.X = newx
                                NodeO.Y = newy
                                Dim NodeI As Node3D = subwayalignmentA.Points(i).Point.Clone
                                ' Each new node starts as a clone of the corner, and its point,
                                ' shape and tag are overwritten below.
                                For s = 1 To 3
                                    subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                                Next
                                ' Resulting order: entry point (keeps the corner's shape, tag
                                ' AddedPoint), corner copy (shape 1, tag ChangedPoint), exit point
                                ' (shape 1, tag AddedPoint). The ChangedPoint pass reads two
                                ' points on each side of this corner.
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Point = NodeX1
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point = subwayalignmentA.Points(i).Point.Clone
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point = NodeX2
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Shape = 1
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Shape = subwayalignmentA.Points(i).Shape
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Shape = 1
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point.TAG = "ChangedPoint"
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Point.TAG = "AddedPoint"
                                subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point.TAG = "AddedPoint"
                            End If
                        Else
                            subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)

                        End If
                    ElseIf subwayalignmentA.Points(i).Shape = 1 And subwayalignmentA.Points(i + 1).Shape = 0 Then

                        ' A shape-1 point followed by shape 0 gets the same offset test, without
                        ' the DetC check, and only gains points on the side of the next point.
                        detA = Math.Sqrt((subwayalignmentA.Points(i - 1).Point.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (subwayalignmentA.Points(i - 1).Point.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                        detB = Math.Sqrt((subwayalignmentA.Points(i + 1).Point.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (subwayalignmentA.Points(i + 1).Point.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                        angleX1 = calculateangle(subwayalignmentA.Points(i - 1).Point, subwayalignmentA.Points(i).Point)
                        angle2 = calculateangle(subwayalignmentA.Points(i + 1).Point, subwayalignmentA.Points(i).Point)
                        AngleDif = angle2 - angleX1
                        If angleX1 <> angle2 Then
                            Dim detangle As Double = 0.0

                            Dim Angle1R As Double = Math.PI - AngleDif

                            detangle = GetDet(Angle1R, 2 * Radius)

                            If detangle > detA Or detangle > detB Then
                                CalculationString = "There was an error in the calculation please note :" + vbNewLine
                                CalculationString += "‣The Minimum Radius would have to be smaller" + vbNewLine
                                CalculationString += "‣The Distance between turning points is not enough" + vbNewLine
                                CalculationString += "Would you like to continue calculations?"
                                calculationfailed = True
                                GoTo 100
                            Else
                                Dim NodeX1 As Node3D = GetCoords(subwayalignmentA.Points(i).Point, detangle, angleX1)
                                Dim NodeX2 As Node3D = GetCoords(subwayalignmentA.Points(i).Point, detangle, angle2)
                                Dim P1 As Node3D = subwayalignmentA.Points(i).Point.Clone
                                NodeX1.Z = (subwayalignmentA.Points(i).Point.Z + subwayalignmentA.Points(i - 1).Point.Z) / 2
                                NodeX2.Z = (subwayalignmentA.Points(i).Point.Z + subwayalignmentA.Points(i + 1).Point.Z) / 2

                                Dim dettwo = Math.Sqrt((NodeX1.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (NodeX1.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                                Dim dettwo2 = Math.Sqrt((NodeX2.X - subwayalignmentA.Points(i).Point.X) ^ 2 + (NodeX2.Y - subwayalignmentA.Points(i).Point.Y) ^ 2)
                                Dim slope As Double = (NodeX1.Y - P1.Y) / (NodeX1.X - P1.X) * -1
                                Dim slope2 As Double = (NodeX2.Y - P1.Y) / (NodeX2.X - P1.X) * -1
                                Dim angle1 As Double = NodeX1.Y - slope * NodeX1.X
                                Dim newx As Double = (NodeX2.Y - slope * NodeX2.X - angle1) / (slope - slope2)
                                Dim newy As Double = slope * newx + angle1
                                Dim detthree As Double = Math.Sqrt((newx - NodeX1.X) ^ 2 + (newy - NodeX1.Y) ^ 2)
                                Dim detthree2 As Double = Math.Sqrt((newx - NodeX2.X) ^ 2 + (newy - NodeX2.Y) ^ 2)
                                Dim NodeC As New Node3D
                                Dim NodeO As New Node3D
                                NodeC.X = (NodeX1.X + NodeX2.X) / 2
                                NodeC.Y = (NodeX1.Y + NodeX2.Y) / 2
                                NodeO.X = newx
                                NodeO.Y = newy
                                Dim NodeI As Node3D = subwayalignmentA.Points(i).Point.Clone


                                Dim Aligment1 As List(Of Node3D) = Nothing
                                Dim Aligment2 As New List(Of Node3D)
                                ' Points(i - 2) is read here, so the arc is sampled only from i of
                                ' 2; below that the point is copied. Aligment1 samples the arc
                                ' ending at this point, and Count - 3 needs at least three samples.
                                If i >= 2 Then Aligment1 = SubwayAlignment.ArcPoints(subwayalignmentA.Points(i - 2).Point, subwayalignmentA.Points(i).Point, subwayalignmentA.Points(i - 1).Point, 1, 20)
                                If Aligment1 IsNot Nothing Then
                                    ' Aligment2 samples an arc from the third-from-last sample of
                                    ' Aligment1 to NodeX2, with the corner as third argument. Its
                                    ' sample at (Count - 1) / 2, rounded when stored as an
                                    ' Integer, becomes the corner in the three-point case; 20
                                    ' samples give 9.5, which rounds to 10.
                                    Aligment2 = SubwayAlignment.ArcPoints(Aligment1(Aligment1.Count - 3), NodeX2, subwayalignmentA.Points(i).Point, 1, 20)
                                    Dim angle1stsmoothed As Double = GetDet2(Aligment1(Aligment1.Count - 3), subwayalignmentA.Points(i).Point)
                                    Dim angle1stsmoothedline As Double = GetDet2(subwayalignmentA.Points(i).Point, NodeX2)
                                    Dim angle2ndsmoothedline As Double = GetDet2(subwayalignmentA.Points(i).Point, subwayalignmentA.Points(i - 1).Point)
                                    Dim angle3rdsmoothedline As Double = GetDet2(subwayalignmentA.Points(i).Point, subwayalignmentA.Points(i + 1).Point)
                                    ' The names say angle, but all four values are GetDet2
                                    ' distances. They choose between a three-point replacement
                                    ' (earlier arc sample, corner, exit point) and a two-point one
                                    ' (corner, exit point).
                                    If angle1stsmoothed < angle2ndsmoothedline And angle1stsmoothedline > angle3rdsmoothedline Then
                                        If Aligment2 IsNot Nothing Then
                                            Dim indexcopy As Integer = (Aligment2.Count - 1) / 2
                                            For s = 1 To 3
                                                subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                                            Next
                                            subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point = Aligment2(indexcopy)
                                        Else
                                            For s = 1 To 3
                                                subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                                            Next
                                            ' Without Aligment2, the middle node keeps the
                                            ' corner's own position.
                                            subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point = subwayalignmentA.Points(i).Point.Clone
                                        End If
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Point = Aligment1(Aligment1.Count - 3)
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point = NodeX2
                                        ' The exit point gets shape 0 in this three-point case but
                                        ' shape 1 in the two-point case below.
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Shape = 0
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Shape = subwayalignmentA.Points(i).Shape
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Shape = 1
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point.TAG = "ChangedPoint2"
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 3).Point.TAG = "AddedPoint"
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point.TAG = "AddedPoint"
                                    Else
                                        ' Two-point case: the corner copy is tagged ChangedPoint2
                                        ' and the exit point AddedPoint, and no point is added on
                                        ' the previous side.
                                        For s = 1 To 2
                                            subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                                        Next
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point = subwayalignmentA.Points(i).Point.Clone
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point = NodeX2
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Shape = 1
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Shape = 1
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 2).Point.TAG = "ChangedPoint2"
                                        subwayalignmentB.Points(subwayalignmentB.Points.Count - 1).Point.TAG = "AddedPoint"

                                    End If
                                Else
                                    ' With no arc samples, because i is below 2 or ArcPoints
                                    ' returned Nothing, the point is copied and no exit point is
                                    ' added.
                                    subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)

                                End If

                            End If
                        End If

                    Else
100:
                        ' Both failure GoTos land on label 100, so a failed corner is copied
                        ' exactly like a point that was never examined.
                        subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)
                    End If
                Else

                    subwayalignmentB.Points.Add(subwayalignmentA.Points(i).Clone)

                End If


            Next

        End If
        ' Second pass, moving each ChangedPoint corner. Every ChangedPoint added above lies inside
        ' these bounds, since the first point precedes its entry point and the final point follows
        ' its exit point; so j - 2 and j + 2 are always valid.
        For j = 2 To subwayalignmentB.Points.Count - 3
            If subwayalignmentB.Points(j).Point.TAG = "ChangedPoint" Then
                Dim Angle1 As Double = 0.0
                Dim angle2 As Double = 0.0
                Dim Angle3 As Double = 0.0
                ' Angle1 is the travel direction into the entry point (from j - 2 to j - 1), and
                ' Angle3 the direction out of the exit point (from j + 1 to j + 2).
                Angle1 = calculateangle(subwayalignmentB.Points(j - 1).Point, subwayalignmentB.Points(j - 2).Point)
                Angle3 = calculateangle(subwayalignmentB.Points(j + 2).Point, subwayalignmentB.Points(j + 1).Point)
                Dim IntedangleA As Double = 500
                Dim IntedangleB As Double = 500
                Dim dangleA1 As New Node3D
                Dim dangleB1 As New Node3D
                Dim PtsArc As New List(Of Node3D)
                ' Samples the arc ArcPoints builds between the entry and exit points, with the
                ' corner as third argument.
                PtsArc = SubwayAlignment.ArcPoints(subwayalignmentB.Points(j - 1).Point, subwayalignmentB.Points(j + 1).Point, subwayalignmentB.Points(j).Point, 1, 20)
                If PtsArc IsNot Nothing Then

                    For k = 1 To PtsArc.Count - 1
                        angle2 = calculateangle(PtsArc(k), PtsArc(k - 1))
                        ' Tracks the arc step closest to the incoming direction. When even the
                        ' best step differs by more than 0.1 rad, the entry point itself is used.
                        ' The test runs on every improvement, so the final choice follows the
                        ' final best difference.
                        If Math.Abs(angle2 - Angle1) < IntedangleA Then
                            IntedangleA = Math.Abs(angle2 - Angle1)
                            dangleA1 = PtsArc(k)
                            If IntedangleA > 0.1 Then
                                dangleA1 = subwayalignmentB.Points(j - 1).Point.Clone
                            End If

                        End If
                        If Math.Abs(angle2 - Angle3) < IntedangleB Then
                            IntedangleB = Math.Abs(angle2 - Angle3)
                            dangleB1 = PtsArc(k - 1)
                            If IntedangleB > 0.1 Then
                                dangleB1 = subwayalignmentB.Points(j + 1).Point.Clone
                            End If
                        End If
                    Next

                    ' Both lines are anchored at the neighbours and take their slopes from the
                    ' corner toward the chosen samples. When both fallbacks were taken, each line
                    ' passes through the corner itself, so the intersection is the unchanged
                    ' corner.
                    Dim PointA As Node3D = subwayalignmentB.Points(j - 1).Point
                    Dim PointB As Node3D = subwayalignmentB.Points(j + 1).Point
                    Dim slope1 As Double = (dangleA1.Y - subwayalignmentB.Points(j).Point.Y) / (dangleA1.X - subwayalignmentB.Points(j).Point.X)
                    Dim slope1C As Double = (dangleB1.Y - subwayalignmentB.Points(j).Point.Y) / (dangleB1.X - subwayalignmentB.Points(j).Point.X)
                    Dim detA1 As Double = PointA.Y - slope1 * PointA.X
                    Dim detC1 As Double = PointB.Y - slope1C * PointB.X
                    ' Same line intersection as in getCenter2, written as −(detA1 − detC1) /
                    ' (slope1 − slope1C). A NaN y leaves the corner where it was; only X and Y are
                    ' changed, and Z is kept.
                    Dim x As Double = -(detA1 - detC1) / (slope1 - slope1C)
                    Dim y As Double = slope1 * x + detA1
                    If Double.IsNaN(y) = False Then
                        subwayalignmentB.Points(j).Point.X = x
                        subwayalignmentB.Points(j).Point.Y = y

                    End If
                End If




            End If
        Next
        ' Runs after the ChangedPoint pass, so a neighbouring corner sampled through Points(i - 2)
        ' has already been moved. The bounds keep i - 3 and i + 3 in range.
        For i = 3 To subwayalignmentB.Points.Count - 4
            ' Third pass, for the ChangedPoint2 corners produced by the ElseIf branch of the first
            ' pass.
            If subwayalignmentB.Points(i).Point.TAG = "ChangedPoint2" Then
                ' When the point after is shape 0, the outgoing direction is the step from i + 1
                ' to i + 2. Otherwise it is the first step of the arc sampled over i + 1 to i + 3.
                If subwayalignmentB.Points(i + 1).Shape = 0 Then
                    Dim Aligment1 As New List(Of Node3D)
                    Aligment1 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i - 1).Point, subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i).Point, 1, 20)
                    Dim Aligment2 As New List(Of Node3D)
                    Aligment2 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i - 3).Point, subwayalignmentB.Points(i - 1).Point, subwayalignmentB.Points(i - 2).Point, 1, 20)
                    Dim angle1 As Double = 0.0
                    Dim angle2 As Double = 0.0
                    Dim Angle3 As Double = 0.0
                    ' angle1 is the direction of the step between the last two samples of the arc
                    ' built over i - 3 to i - 1.
                    angle1 = calculateangle(Aligment2(Aligment2.Count - 1), Aligment2(Aligment2.Count - 2))
                    Angle3 = calculateangle(subwayalignmentB.Points(i + 2).Point, subwayalignmentB.Points(i + 1).Point)
                    Dim IntedangleA As Double = 500
                    Dim IntedangleB As Double = 500
                    Dim dangleA1 As New Node3D
                    Dim dangleB1 As New Node3D
                    If Aligment1 IsNot Nothing Then

                        For g = 1 To Aligment1.Count - 1
                            angle2 = calculateangle(Aligment1(g), Aligment1(g - 1))
                            If Math.Abs(angle2 - angle1) < IntedangleA Then
                                IntedangleA = Math.Abs(angle2 - angle1)
                                dangleA1 = Aligment1(g)
                                If IntedangleA > 0.1 Then
                                    dangleA1 = subwayalignmentB.Points(i - 1).Point
                                End If

                            End If
                            If Math.Abs(angle2 - Angle3) < IntedangleB Then
                                IntedangleB = Math.Abs(angle2 - Angle3)
                                dangleB1 = Aligment1(g - 1)
                                If IntedangleB > 0.1 Then
                                    dangleB1 = subwayalignmentB.Points(i + 1).Point
                                End If
                            End If
                        Next
                        Dim PointA As Node3D = subwayalignmentB.Points(i - 1).Point.Clone
                        Dim PointB As Node3D = subwayalignmentB.Points(i + 1).Point.Clone
                        Dim slope1 As Double = (dangleA1.Y - subwayalignmentB.Points(i).Point.Y) / (dangleA1.X - subwayalignmentB.Points(i).Point.X)
                        Dim slope1C As Double = (dangleB1.Y - subwayalignmentB.Points(i).Point.Y) / (dangleB1.X - subwayalignmentB.Points(i).Point.X)
                        Dim detA1 As Double = PointA.Y - slope1 * PointA.X
                        Dim detC1 As Double = PointB.Y - slope1C * PointB.X
                        Dim x As Double = -(detA1 - detC1) / (slope1 - slope1C)
                        Dim y As Double = slope1 * x + detA1
                        Dim NodeC As New Node3D
                        NodeC.X = x
                        NodeC.Y = y
                        ' The move is accepted only when the new position is closer to the old
                        ' corner than the two neighbours are to each other. For example,
                        ' neighbours 40 apart and an intersection 55 from the corner leave the
                        ' corner unchanged.
                        Dim insertcheck3 As Double = GetDet2(NodeC, subwayalignmentB.Points(i).Point)
                        Dim smalldet1 As Double = GetDet2(subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i - 1).Point)

                        If Double.IsNaN(y) = False AndAlso insertcheck3 < smalldet1 Then
                            subwayalignmentB.Points(i).Point.X = x
                            subwayalignmentB.Points(i).Point.Y = y
                        End If
                    End If

                Else
                    Dim Aligment1 As New List(Of Node3D)
                    Aligment1 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i - 1).Point, subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i).Point, 1, 20)
                    Dim Aligment2 As New List(Of Node3D)
                    Aligment2 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i - 3).Point, subwayalignmentB.Points(i - 1).Point, subwayalignmentB.Points(i - 2).Point, 1, 20)
                    Dim Aligment3 As New List(Of Node3D)
                    ' Aligment3 samples the following arc; its first step, from index 0 to 1,
                    ' gives the outgoing direction.
                    Aligment3 = SubwayAlignment.ArcPoints(subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i + 3).Point, subwayalignmentB.Points(i + 2).Point, 1, 20)
                    Dim angle1 As Double = 0.0
                    Dim angle1stm As Double = 0.0
                    Dim angle2 As Double = 0.0
                    angle1 = calculateangle(Aligment2(Aligment2.Count - 1), Aligment2(Aligment2.Count - 2))
                    angle2 = calculateangle(Aligment3(1), Aligment3(0))

                    Dim IntedangleA As Double = 500
                    Dim IntedangleB As Double = 500
                    Dim dangleA1 As New Node3D
                    Dim dangleB1 As New Node3D
                    If Aligment1 IsNot Nothing Then

                        For g = 1 To Aligment1.Count - 1
                            angle1stm = calculateangle(Aligment1(g), Aligment1(g - 1))
                            If Math.Abs(angle1stm - angle1) < IntedangleA Then
                                IntedangleA = Math.Abs(angle1stm - angle1)
                                dangleA1 = Aligment1(g)
                                If IntedangleA > 0.1 Then
                                    dangleA1 = subwayalignmentB.Points(i - 1).Point
                                End If

                            End If
                            If Math.Abs(angle1stm - angle2) < IntedangleB Then
                                IntedangleB = Math.Abs(angle1stm - angle2)
                                dangleB1 = Aligment1(g - 1)
                                If IntedangleB > 0.1 Then
                                    dangleB1 = subwayalignmentB.Points(i + 1).Point
                                End If
                            End If
                        Next
                        Dim PointA As Node3D = subwayalignmentB.Points(i - 1).Point.Clone
                        Dim PointB As Node3D = subwayalignmentB.Points(i + 1).Point.Clone
                        Dim slope1 As Double = (dangleA1.Y - subwayalignmentB.Points(i).Point.Y) / (dangleA1.X - subwayalignmentB.Points(i).Point.X)
                        Dim slope1C As Double = (dangleB1.Y - subwayalignmentB.Points(i).Point.Y) / (dangleB1.X - subwayalignmentB.Points(i).Point.X)
                        Dim detA1 As Double = PointA.Y - slope1 * PointA.X
                        Dim detC1 As Double = PointB.Y - slope1C * PointB.X
                        Dim x As Double = -(detA1 - detC1) / (slope1 - slope1C)
                        Dim y As Double = slope1 * x + detA1
                        Dim NodeC As New Node3D
                        NodeC.X = x
                        NodeC.Y = y
                        Dim insertcheck3 As Double = GetDet2(NodeC, subwayalignmentB.Points(i).Point)
                        Dim smalldet1 As Double = GetDet2(subwayalignmentB.Points(i + 1).Point, subwayalignmentB.Points(i - 1).Point)
                        If Double.IsNaN(y) = False AndAlso insertcheck3 < smalldet1 Then
                            subwayalignmentB.Points(i).Point.X = x
                            subwayalignmentB.Points(i).Point.Y = y

                        End If
                    End If

                End If
            End If

        Next
        ' On failure the user decides. Yes clears calculationfailed, so BTNOk_Click closes the
        ' form with failing corners copied unchanged. No returns with the flag set, so the form
        ' stays open. A run without failures shows no message here.
        If calculationfailed = True Then
            Dim msg As MsgBoxResult = MsgBox(CalculationString, vbYesNo, "Smoothing Calculations Error")
            If msg = vbYes Then
                calculationfailed = False
            Else
                Exit Sub
            End If
        End If





    End Sub
    ''' <summary>
    ''' Direction in radians, from −π to π, of the vector from PointB to PointA. PointA (0,1) and
    ''' PointB (0,0) give π/2, and swapping the arguments turns the result by π.
    ''' </summary>
    Friend Function calculateangle(ByRef PointA As Node3D, ByRef PointB As Node3D)
        Return ATan2(PointA.Y - PointB.Y, PointA.X - PointB.X)
    End Function
    ''' <summary>
    ''' Polar to Cartesian: detpoint along Theta, so 10 at π/2 gives about (0, 10). Z keeps the
    ''' Node3D default.
    ''' </summary>
    Friend Function GetVectors(ByRef detpoint As Double, ByRef Theta As Double)
        Dim PointX As New Node3D
        PointX.X = detpoint * Math.Cos(Theta)
        PointX.Y = detpoint * Math.Sin(Theta)
        Return PointX
    End Function
    ''' <summary>
    ''' Point moved by detpoint in direction Theta, keeping Point's Z; CalculateAllAngles then
    ''' overwrites that Z with leg mid-heights.
    ''' </summary>
    Friend Function GetCoords(ByRef Point As Node3D, ByRef detpoint As Double, ByRef Theta As Double)
        Dim node As New Node3D
        Dim Point2 As Node3D = GetVectors(detpoint, Theta)
        node.X = Point2.X + Point.X
        node.Y = Point2.Y + Point.Y
        node.Z = Point.Z
        Return node
    End Function
    ''' <summary>
    ''' Law of cosines for two sides of length radiusC enclosing theta, which equals
    ''' 2·radiusC·|sin(theta/2)|. Example: theta π/3 and radiusC 10 give √(200 − 100) = 10.
    ''' </summary>
    Friend Function GetDet(ByRef theta As Double, ByRef radiusC As Double)
        Return Math.Sqrt(2 * radiusC ^ 2 - 2 * radiusC ^ 2 * Math.Cos(theta))
    End Function
    ''' <summary>
    ''' Distance in the X–Y plane only; Z does not enter.
    ''' </summary>
    Friend Function GetDet2(ByRef Point1 As Node3D, ByRef Point2 As Node3D)
        Dim detX As Double = Point1.X - Point2.X
        Dim detY As Double = Point1.Y - Point2.Y
        Return Math.Sqrt(detX ^ 2 + detY ^ 2)
    End Function
    ''' <summary>
    ''' getGauge writes TextBox5, whose own handler already recalculates when the text changes. The
    ''' call here also covers index 0 and text that did not change.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        getGauge(ComboBox1.SelectedIndex)
        CalculateRadius()
    End Sub

    ''' <summary>
    ''' Speed presets per unit system. Writing TextBox1 raises TextBox1_TextChanged and recalculates
    ''' the radius; other indexes leave TextBox1 as it is.
    ''' </summary>
    Private Sub CBX_SHAPE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SHAPE.SelectedIndexChanged
        Select Case Project3D.GeneralInfo.UnitSystem
            Case UnitSystemType.English
                Select Case CBX_SHAPE.SelectedIndex
                    Case 0
                        TextBox1.Text = 43.495983456613374
                    Case 1
                        TextBox1.Text = 49.709695378986716
                End Select
            Case UnitSystemType.SI
                Select Case CBX_SHAPE.SelectedIndex
                    Case 0
                        TextBox1.Text = 70
                    Case 1
                        TextBox1.Text = 80
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Fills the input boxes and unit labels for English units. Each box write raises its
    ''' TextChanged handler, so CalculateRadius can already run here, before the constructor sets
    ''' the combo selections.
    ''' </summary>
    Private Sub GenerateEnglishSystem()
        TextBox1.Text = 43.495983456613374
        TextBox5.Text = 4708.0054
        TextBox6.Text = 6.299212598425197
        TextBox7.Text = 3.937007874015748
        Label4.Text = "Miles/Hour"
        Label5.Text = "ft"
        Label9.Text = "ft"
        Label12.Text = "in"
        Label13.Text = "in"

    End Sub
    ''' <summary>
    ''' Same radius formula as CalculateRadius, but from parameters instead of the boxes: speed ×
    ''' 1000/3600, squared, times gauge, over (cant + deficiency) × g. Gauge and cant share a unit,
    ''' so the result is in metres, then divided by ft_m for English units. In both systems the
    ''' speed is converted as km/h.
    ''' </summary>
    Private Function CalcRadous(Optional ByVal TrainMaxVelocity As Double = 70, Optional ByVal TrainGauge As Double = 1435, Optional ByVal GravitationalPull As Double = 9.81, Optional ByVal TrainCant As Double = 160, Optional ByVal TrainCantDeficiency As Double = 100)
        Dim TrainMinRadius As Double = 100
        Dim Radius As Double = 100
        Select Case Project3D.GeneralInfo.UnitSystem
            Case UnitSystemType.English
                TrainMaxVelocity = TrainMaxVelocity
                TrainGauge = TrainGauge
                TrainCantDeficiency = TrainCantDeficiency
                TrainCant = TrainCant

            Case UnitSystemType.SI

        End Select
        'adjust for parameters in meters
        TrainMaxVelocity = TrainMaxVelocity * 1000 / 3600
        TrainMinRadius = TrainMaxVelocity ^ 2 * TrainGauge / ((TrainCant + TrainCantDeficiency) * GravitationalPull)
        Select Case Project3D.GeneralInfo.UnitSystem
            Case UnitSystemType.SI
                Radius = TrainMinRadius

            Case UnitSystemType.English
                Radius = TrainMinRadius / ft_m

        End Select
        Return Radius
    End Function
    ''' <summary>
    ''' Reads speed, gauge, cant deficiency and cant from TextBox1, 5, 6 and 7 through getnumbers.
    ''' English entries are converted from mph to km/h (× 1.609344) and from inches to millimetres
    ''' (× 25.4); km/h then becomes m/s, and R = v²·G / ((E + D)·g). Example: 80 km/h, 1435, 160 and
    ''' 100 give 22.22 m/s, and 493.8 × 1435 / (260 × 9.81) ≈ 277.8. The result goes to
    ''' MinimumCurveRadius and TextBox2.
    ''' </summary>
    Private Sub CalculateRadius()
        ' Every box must be non-empty. Because getnumbers keeps only digits and one separator, a
        ' box holding no digits still yields an empty string for the conversion below.
        If TextBox1.Text <> "" And TextBox5.Text <> "" And TextBox6.Text <> "" And TextBox7.Text <> "" Then
            Dim TrainMaxVelocity As Double = getnumbers(Me.TextBox1.Text)
            Dim TrainGauge As Double = getnumbers(Me.TextBox5.Text)
            Dim TrainCantDeficiency As Double = getnumbers(Me.TextBox6.Text)
            Dim TrainCant As Double = getnumbers(Me.TextBox7.Text)
            Select Case Project3D.GeneralInfo.UnitSystem
                Case UnitSystemType.English
                    TrainMaxVelocity = 1.609344 * TrainMaxVelocity
                    TrainGauge = 25.4 * TrainGauge
                    TrainCant = 25.4 * TrainCant
                    TrainCantDeficiency = 25.4 * TrainCantDeficiency
                Case UnitSystemType.SI


            End Select
            'adjust for parameters in meters
            TrainMaxVelocity = TrainMaxVelocity * 1000 / 3600
            ' Radius first holds the result in metres. Writing TextBox2 below raises
            ' TextBox2_TextChanged, which replaces Radius with the displayed value whenever the
            ' text actually changes.
            Radius = TrainMaxVelocity ^ 2 * TrainGauge / ((TrainCant + TrainCantDeficiency) * GravitationalPull)
            Select Case Project3D.GeneralInfo.UnitSystem
                Case UnitSystemType.English
                    MinimumCurveRadius = Radius / ft_m
                    Me.TextBox2.Text = MinimumCurveRadius
                Case UnitSystemType.SI
                    MinimumCurveRadius = Radius
                    Me.TextBox2.Text = MinimumCurveRadius
            End Select

        End If

    End Sub
    ''' <summary>
    ''' Index 0 enables TextBox5 for a typed gauge, and indexes 1 to 4 set a fixed gauge and keep
    ''' the box disabled. The box gets the number CalculateRadius reads. The Gauge field gets the
    ''' same number in English units and that number divided by 1000 in SI. Any other index only
    ''' disables the box.
    ''' </summary>
    Sub getGauge(ByRef indexnumber As Integer)
        TextBox5.Enabled = False
        Select Case Project3D.GeneralInfo.UnitSystem

            Case UnitSystemType.English
                Select Case indexnumber
                    Case 0
                        TextBox5.Enabled = True
                    Case 1
                        Gauge = 56.496062992125985
                        TextBox5.Text = 56.496062992125985
                    Case 2
                        Gauge = 62.99212598425197
                        TextBox5.Text = 62.99212598425197
                    Case 3
                        Gauge = 84.25196850393701
                        TextBox5.Text = 84.25196850393701
                    Case 4
                        Gauge = 19.68503937007874
                        TextBox5.Text = 19.68503937007874
                End Select
            Case UnitSystemType.SI
                Select Case indexnumber
                    Case 0
                        TextBox5.Enabled = True

                    Case 1
                        Gauge = 1.435
                        TextBox5.Text = 1435
                    Case 2
                        Gauge = 1.6
                        TextBox5.Text = 1600
                    Case 3
                        Gauge = 2.14
                        TextBox5.Text = 2140
                    Case 4
                        Gauge = 0.5
                        TextBox5.Text = 500

                End Select
        End Select

    End Sub
    ''' <summary>
    ''' Keeps digits and turns the first '.' or ',' into '.'; everything else is dropped, including
    ''' a minus sign and any later separator. Example: "1,234.5 m" becomes "1.2345" and "-12"
    ''' becomes "12". The result is a String, converted to Double where it is assigned.
    ''' </summary>
    Private Function getnumbers(ByRef string1 As String)
        Dim pointexists As Boolean = False
        Dim Newstring As String = ""
        For Each st As Char In string1
            If Char.IsDigit(st) Then
                Newstring += st
            ElseIf (st = "." Or st = ",") And pointexists = False Then
                Newstring += "."
                pointexists = True
            End If
        Next
        Return Newstring
    End Function
    ''' <summary>
    ''' Keeps Radius in step with the radius box, whether the text was typed or written by
    ''' CalculateRadius; text that is not numeric after filtering leaves Radius unchanged.
    ''' </summary>
    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        Dim radiusText As String = getnumbers(Me.TextBox2.Text)
        If IsNumeric(radiusText) Then
            Radius = radiusText
        End If
    End Sub

    Private Sub TextBox4_TextChanged(sender As Object, e As EventArgs)
        CalculateRadius()
    End Sub

    ''' <summary>
    ''' Each input box recalculates on every change and overwrites TextBox2, so a typed radius lasts
    ''' only until speed, gauge, cant or deficiency changes.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        CalculateRadius()
    End Sub

    Private Sub TextBox5_TextChanged(sender As Object, e As EventArgs) Handles TextBox5.TextChanged
        CalculateRadius()
    End Sub

    Private Sub TextBox6_TextChanged(sender As Object, e As EventArgs) Handles TextBox6.TextChanged
        CalculateRadius()
    End Sub

    Private Sub TextBox7_TextChanged(sender As Object, e As EventArgs) Handles TextBox7.TextChanged
        CalculateRadius()
    End Sub

    Private Sub Label9_Click(sender As Object, e As EventArgs) Handles Label9.Click

    End Sub
End Class



' Turns one stage of wall results, given per elevation as plain arrays, 2-D stage arrays or
' SoilSpring arrays, into a list of diagram elements and draws them as CAD blocks. A constructor
' fills valuesList through the matching consolidateArrays overload, then recalcAll sets the value
' range and elevation span and picks a round axis range and tick step. Two diagrams can share one
' range through setCommonMinMax before drawing. renderDiagram maps values to drawing units with
' the width-to-axis ratio, draws the profile, optional fill, arrows and labels, and calls
' renderHorizontalScaleAxis for the value axis.
Namespace CalnotoCad
Class wallDiagram
    ''' <summary>
    ''' One point of the diagram at one elevation; when hasSingleValue is False it carries two
    ''' values at that elevation, value and valueDown, which the drawing joins with a horizontal
    ''' jump.
    ''' </summary>
    Friend Class diagramElement
        Friend elevation As Double
        Friend value As Double
        Friend valueDown As Double
        Friend hasSingleValue As Boolean
        ''' <summary>
        ''' valueDown stays 0 for single-valued elements, so it is skipped here; counting it would
        ''' force 0 into every range.
        ''' </summary>
        Friend Function getMinValue() As Double
            If Me.hasSingleValue Then
                Return Me.value
            Else
                Return Math.Min(Me.value, Me.valueDown)
            End If
        End Function
        Friend Function getMaxValue() As Double
            If Me.hasSingleValue Then
                Return Me.value
            Else
                Return Math.Max(Me.value, Me.valueDown)
            End If
        End Function
    End Class
    ''' <summary>
    ''' Kept in the order of the elevation array: calcMinMax treats the first element as the top and
    ''' the last as the bottom, and renderDiagram draws the profile in this order.
    ''' </summary>
    Friend Property valuesList As List(Of diagramElement)
    Friend Property minValue As Double
    Friend Property maxValue As Double

    ''' <summary>
    ''' Whole-number axis range and tick spacing chosen by calcScaleMinMax; drawing scale and ticks
    ''' come from these, not from minValue and maxValue.
    ''' </summary>
    Friend Property minScale As Integer
    Friend Property maxScale As Integer
    Friend Property stepScale As Integer
    Friend Property topElevation As Double
    Friend Property bottomElevation As Double

    ''' <summary>
    ''' Diagram type codes; in this class DIAGRAM_DEFLECTION is also used as the plain number 10,
    ''' both as the tick-count limit in calcScaleMinMax and as a text alignment code.
    ''' </summary>
    Friend Const DIAGRAM_LATERAL = 0
    Friend Const DIAGRAM_VERTICAL_STRESS = 1
    Friend Const DIAGRAM_EFFECTIVE_VERTICAL = 2
    Friend Const DIAGRAM_NET_HORIZONTAL = 3
    Friend Const DIAGRAM_WATER_NET = 4
    Friend Const DIAGRAM_WATER_PRESSURE = 6
    Friend Const DIAGRAM_SURCHARGE = 7
    Friend Const DIAGRAM_MOMENT = 8
    Friend Const DIAGRAM_SHEAR = 9
    Friend Const DIAGRAM_DEFLECTION = 10
    Friend Const DIAGRAM_SEISMIC = 23
    Friend Const DIAGRAM_AXIAL = 28
    Friend Const DIAGRAM_WATER_GRADIENT = 29
    Friend Const DIAGRAM_APPARENT_ENVELOPE = 39
    Public Sub New(ByRef elevation() As Double, ByRef arr1() As MOD_SoilSpringDeepEX.SoilSpring, ByRef arr2() As MOD_SoilSpringDeepEX.SoilSpring, ByVal StageIndex As Integer, Optional ByVal reverseValues As Boolean = True)
        Me.stepScale = 1
        Me.valuesList = consolidateArrays(elevation, arr1, arr2, StageIndex, reverseValues)
        If Me.valuesList IsNot Nothing Then
            recalcAll()
        End If
    End Sub
    Public Sub New(ByRef elevation() As Double, ByRef arr1(,) As Double, ByRef arr2(,) As Double, ByVal StageIndex As Integer, Optional ByVal reverseValues As Boolean = True)
        Me.stepScale = 1
        Me.valuesList = consolidateArrays(elevation, arr1, arr2, StageIndex, reverseValues)
        recalcAll()
    End Sub
    Public Sub New(ByRef elevation() As Double, ByRef arr1() As Double, ByRef arr2() As Double, ByVal StageIndex As Integer, Optional ByVal reverseValues As Boolean = True)
        Me.stepScale = 1
        Me.valuesList = consolidateArrays(elevation, arr1, arr2, StageIndex, reverseValues)
        recalcAll()
    End Sub
    ''' <summary>
    ''' calcMinMax must run first because the axis search reads minValue and maxValue; any range
    ''' widened earlier with importMinMax is replaced by the list's own range.
    ''' </summary>
    Public Sub recalcAll()
        If Me.valuesList IsNot Nothing Then
            calcMinMax()
            Call calcScaleMinMax()
        End If
    End Sub
    Friend Function consolidateArrays(ByRef elevation() As Double, ByRef arr1() As MOD_SoilSpringDeepEX.SoilSpring, ByRef arr2() As MOD_SoilSpringDeepEX.SoilSpring, ByVal StageIndex As Integer, ByVal reverseValues As Boolean) As List(Of wallDiagram.diagramElement)
        Dim list As New List(Of wallDiagram.diagramElement)
        ' A Nothing elevation array gives Nothing, while a Nothing arr2 only makes every element
        ' single-valued; the loop length comes from elevation, so arr1 and arr2 need at least as
        ' many entries.
        If elevation Is Nothing Then
            Return Nothing
        Else
            Dim n As Integer = elevation.Length - 1
            Dim s As Integer = 1
            ' reverseValues, True by default, flips every sign: a stored 12.5 becomes -12.5.
            If reverseValues Then
                s = -1
            End If
            For i = 0 To n
                Dim el As New diagramElement
                el.elevation = elevation(i)
                el.value = s * arr1(i).R(StageIndex)
                If arr2 IsNot Nothing Then
                    el.valueDown = s * arr2(i).R(StageIndex)
                    el.hasSingleValue = False
                Else
                    el.hasSingleValue = True
                End If
                list.Add(el)
            Next

        End If
        Return list
    End Function
    Friend Function consolidateArrays(ByRef elevation() As Double, ByRef arr1(,) As Double, ByRef arr2(,) As Double, ByVal StageIndex As Integer, ByVal reverseValues As Boolean) As List(Of wallDiagram.diagramElement)
        Dim list As New List(Of wallDiagram.diagramElement)
        If elevation Is Nothing Then
            Return Nothing
        Else
            Dim n As Integer = elevation.Length - 1
            Dim s As Integer = 1
            If reverseValues Then
                s = -1
            End If
            ' A Nothing arr1 gives an empty list rather than failing on first access; recalcAll
            ' then sees min and max of 0 and builds an axis of -1 to 1 with step 1.
            If arr1 IsNot Nothing Then
                For i = 0 To n
                    Dim el As New diagramElement
                    el.elevation = elevation(i)
                    el.value = s * arr1(i, StageIndex)
                    If arr2 IsNot Nothing Then
                        el.valueDown = s * arr2(i, StageIndex)
                        el.hasSingleValue = False
                    Else
                        el.hasSingleValue = True
                    End If
                    list.Add(el)
                Next
            End If
        End If
        Return list
    End Function
    Friend Function consolidateArrays(ByRef elevation() As Double, ByRef arr1() As Double, ByRef arr2() As Double, ByVal StageIndex As Integer, ByVal reverseValues As Boolean) As List(Of wallDiagram.diagramElement)
        Dim list As New List(Of wallDiagram.diagramElement)
        If elevation Is Nothing Then
            Return Nothing
        Else
            Dim n As Integer = elevation.Length - 1
            Dim s As Integer = 1
            If reverseValues Then
                s = -1
            End If
            For i = 0 To n

                Dim el As New diagramElement
                el.elevation = elevation(i)
                el.value = s * arr1(i)
                If arr2 IsNot Nothing Then
                    el.valueDown = s * arr2(i)
                    el.hasSingleValue = False
                Else
                    el.hasSingleValue = True
                End If
                list.Add(el)
            Next
        End If
        Return list
    End Function

    Friend Sub calcMinMax()
        If Me.valuesList IsNot Nothing AndAlso Me.valuesList.Count > 0 Then
            ' Seeded from the first element instead of 0, so an all-positive diagram keeps a
            ' positive minValue.
            Dim _min As Double = (Me.valuesList(0)).getMinValue
            Dim _max As Double = (Me.valuesList(0)).getMaxValue
            For Each el As diagramElement In valuesList
                _min = Math.Min(_min, el.getMinValue)
                _max = Math.Max(_max, el.getMaxValue)
            Next
            Me.minValue = _min
            Me.maxValue = _max
            Me.topElevation = (Me.valuesList(0)).elevation
            Me.bottomElevation = (Me.valuesList(Me.valuesList.Count - 1)).elevation
        End If
    End Sub
    Friend Sub importMinMax(ByVal exMin As Double, ByVal exMax As Double)
        ' Only widens: exMin 5 against minValue -3 keeps -3; the axis is recomputed at once, but a
        ' later recalcAll drops the widened range.
        Me.minValue = Math.Min(Me.minValue, exMin)
        Me.maxValue = Math.Max(Me.maxValue, exMax)
        Me.calcScaleMinMax()
    End Sub
    Friend Sub setCommonMinMax(ByRef inDiagram As wallDiagram)
        ' Order matters: after the first call Me holds the union, and passing it back gives
        ' inDiagram the same union, so ranges -3..8 and -10..4 both become -10..8.
        Me.importMinMax(inDiagram.minValue, inDiagram.maxValue)
        inDiagram.importMinMax(Me.minValue, Me.maxValue)
    End Sub
    Friend Function getRealWidth() As Double
        Return Me.maxValue - Me.minValue
    End Function
    Friend Function getScaleWidth() As Double
        Return Me.maxScale - Me.minScale
    End Function
    Friend Function getScale(availableWidth) As Double
        Dim sw As Double = getScaleWidth()
        ' A Double tests True when nonzero, so a zero-width axis gives scale 1 instead of a
        ' division by zero; width 400 over an axis of -30..50 gives 5 drawing units per value
        ' unit.
        If sw Then
            Return (availableWidth / sw)
        Else
            Return 1.0
        End If
    End Function
    Friend Function calcScaleMinMax() As Integer
        If Me.valuesList Is Nothing Then
            Return 1
        Else
            Dim scale() As Integer = {1, 5, 10, 25, 50, 100, 200, 250, 500, 1000, 999999}
            Dim si As Integer = 0
            Dim step1 As Integer
            Dim test As Integer = 0
            Do
                test = 0
                step1 = scale(si)
                Dim _min As Integer = 0
                ' Steps down from 0 until strictly below minValue, so 0 is always on the axis, a
                ' minValue of exactly 0 still gets one step below it and a positive minValue
                ' leaves _min at 0; the max loop mirrors this upward.
                While Not (_min < Me.minValue)
                    _min = _min - step1
                    test = test + 1
                End While
                Dim _max As Integer = 0
                While Not (_max > Me.maxValue)
                    _max = _max + step1
                    test = test + 1
                End While
                Me.minScale = _min
                Me.maxScale = _max
                ' Tries the next step size while more than 10 steps were needed: for minValue -23
                ' and maxValue 47, step 1 (72 steps) and step 5 (15) are rejected and step 10
                ' gives -30 to 50 in 8 steps.
                If test > wallDiagram.DIAGRAM_DEFLECTION And step1 <> 1000 Then
                    si = si + 1
                End If
            Loop Until test <= wallDiagram.DIAGRAM_DEFLECTION Or step1 = 1000
            Me.stepScale = scale(si)
            Return test
        End If
    End Function
    Friend Sub scaleValues(ByVal scale As Double)
        ' Both values of every element are multiplied (valueDown of single-valued elements stays
        ' 0), and the range and axis are rebuilt from the new values, so a scale of -1 mirrors the
        ' diagram.
        For Each value In Me.valuesList
            value.value = scale * value.value
            value.valueDown = scale * value.valueDown
        Next
        Me.recalcAll()
    End Sub
    Friend Function renderHorizontalScaleAxis(ByRef insPnt As sVertexType, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal stepValue As Integer, ByVal horScale As Double, ByVal txtHt As Double, ByVal axisLabel As String, ByVal layerName As String, ByVal style As Integer) As sSimpleBlock
        Dim span As Double = txtHt * 5
        Dim yy = insPnt.y + span
        Dim v As New sVertexType(insPnt.x, yy)
        Dim pCAD As New sSimpleBlock(layerName, "ByLayer")
        Dim minScale_ = v.x + Me.minScale * horScale
        Dim maxScale_ = v.x + Me.maxScale * horScale

        Dim sl As New slineType(minScale_, yy, maxScale_, yy, "0", "ByLayer")
        pCAD.addEntity(sl, False)
        Dim slmv = sl.getMidPoint
        ' The axis label is centred over the line's midpoint, 3 text heights above it, at 1.2
        ' times the text height.
        Dim tl As New sTextType(axisLabel, slmv.x, slmv.y + 3 * txtHt, CSng(txtHt * 1.2), 0.0F, layerName, "ByLayer")
        tl.alignment = DIAGRAM_DEFLECTION
        pCAD.addEntity(tl, False)
        Dim x0 As Integer
        Dim tcScaleY As Double = txtHt * 2
        Dim i As Integer = 0
        ' One major tick per stepScale from minScale to maxScale, e.g. 9 ticks for -30..50 step
        ' 10, each hanging 2 text heights below the line with its label half a text height above.
        For x0 = Me.minScale To Me.maxScale Step Me.stepScale
            Dim x As Double = insPnt.x + x0 * horScale
            Dim sl0 As New slineType(x, yy, x, yy - tcScaleY, "0", "ByLayer")
            Dim tcScaleTxt As New sTextType(x0.ToString & " ", x, yy + txtHt * 0.5, CSng(txtHt), 0.0F, layerName, "ByLayer")
            tcScaleTxt.alignment = DIAGRAM_DEFLECTION
            pCAD.addEntity(sl0, False)
            pCAD.addEntity(tcScaleTxt, False)
            ' Four minor ticks at fifths of the step, half as long, fill each interval; none
            ' follow the last major tick, so nothing extends past maxScale.
            If x0 <> maxScale Then
                'minor gradS
                Dim xm As Double = horScale * stepScale / 5
                For j As Double = 1 To 4
                    Dim sl2 As New slineType(x + xm * j, yy, x + xm * j, yy - tcScaleY / 2, "0", "ByLayer")
                    pCAD.addEntity(sl2, False)
                Next
            End If
            i += 1
        Next
        Return pCAD
    End Function
    Friend Function renderDiagram(ByRef insPnt As sVertexType, ByVal availableWidth As Double, ByVal stageI As Integer, ByVal txtHt As Double, ByVal layerName As String, ByVal flagRenderAxis As Boolean, ByVal axisLabel As String, ByVal flagRenderArrows As Boolean, Optional ByVal flagIsFilled As Boolean = True, Optional ByVal flagRenderNegative As Boolean = False, Optional ByVal flagRenderMinMax As Boolean = False) As List(Of sSimpleBlock)
        Dim pcblock As New List(Of sSimpleBlock)
        Dim pcad As New sSimpleBlock(layerName, "ByLayer")
        Dim scale As Double = getScale(availableWidth)
        ' basePnt.x is where value 0 lands, with minScale mapped to insPnt.x: minScale -30 and
        ' scale 5 put zero 150 units right of insPnt; basePnt.y puts topElevation on insPnt.y, and
        ' elevations are drawn 1:1 while only values are scaled.
        Dim basePnt As New sVertexType(insPnt.x - Me.minScale * scale, insPnt.y - Me.topElevation)
        Dim scaleVertex As New sVertexType(insPnt.x - Me.minScale * scale, insPnt.y)
        Dim mnv As sVertexType
        Dim mxv As sVertexType
        ' mn and mx start at 0, so a minimum is recorded only for a value below 0 and a maximum
        ' only for one above 0; otherwise mnv or mxv stays Nothing and its label is skipped.
        Dim mn, mx As Double

        If flagRenderAxis Then
            ' The axis gets scaleVertex so its ticks line up with the profile, and a vertical line
            ' at value 0 from top to bottom elevation joins the axis block.
            Dim axisblock As sSimpleBlock = renderHorizontalScaleAxis(scaleVertex, minScale, maxScale, stepScale, scale, txtHt, axisLabel, "AXES", 0)
            Dim l2 As New slineType(basePnt.x, basePnt.y + Me.topElevation, basePnt.x, basePnt.y + Me.bottomElevation, "0", "ByLayer")
            axisblock.addEntity(l2, False)
            pcblock.Add(axisblock)
        End If
        Dim polarity As Double = 1
        ' flagRenderNegative mirrors only drawn x positions; mn, mx and all labels keep the stored
        ' signs.
        If flagRenderNegative Then polarity = -1
        Dim pg As New sPolylineType
        For Each pnt In Me.valuesList
            Dim v As New sVertexType(basePnt.x + polarity * pnt.value * scale, basePnt.y + pnt.elevation)
            pg.addVertex(v)
            If pnt.value < mn Then
                mn = pnt.value
                mnv = v.clone
            End If
            If pnt.value > mx Then
                mx = pnt.value
                mxv = v.clone
            End If

            If pnt.hasSingleValue = False Then
                Dim v1 As New sVertexType(basePnt.x + polarity * pnt.valueDown * scale, basePnt.y + pnt.elevation)
                ' The second vertex and its labels are added only when checkCoincidence with
                ' tolerance 0.000001 reports the two points as different, so equal values add no
                ' zero-length jump.
                If v.checkCoincidence(v1, False, 0.000001) = False Then
                    pg.addVertex(v1)
                    'render values indication
                    Dim v1x, v2x As sVertexType
                    Dim t1, t2 As String
                    ' Labels are ordered by x so the left one gets alignment 11; a label reading
                    ' 0.00 is not drawn, so a jump to zero shows only the nonzero side.
                    If v.x < v1.x Then
                        v1x = v
                        v2x = v1
                        t1 = String.Format("{0:0.00}", pnt.value)
                        t2 = String.Format("{0:0.00}", pnt.valueDown)
                    Else
                        v1x = v1
                        v2x = v
                        t1 = String.Format("{0:0.00}", pnt.valueDown)
                        t2 = String.Format("{0:0.00}", pnt.value)
                    End If
                    Dim htx As Double = txtHt / 2
                    Dim tg1 As New sTextType(t1, v1x.x, v1x.y - htx / 2, CSng(htx), 0.0F, "DIMENSIONS", "ByLayer")
                    tg1.alignment = 11
                    Dim tg2 As New sTextType(t2, v2x.x, v2x.y - htx / 2, CSng(htx), 0.0F, "DIMENSIONS", "ByLayer")
                    If tg1.text <> "0.00" Then pcad.addEntity(tg1, False)
                    If tg2.text <> "0.00" Then pcad.addEntity(tg2, False)
                End If
                If pnt.valueDown < mn Then
                    mn = pnt.valueDown
                    mnv = v1.clone
                End If
                If pnt.valueDown > mx Then
                    mx = pnt.valueDown
                    mxv = v1.clone
                End If
            End If

        Next
        pcad.addEntity(pg, False)
        If flagIsFilled Then
            Dim phc = New sHatchType(pg)
            phc.drawBoundary = False
            phc.fillAlpha = 50
            phc.exportToDXF = False
            ' The fill follows the profile and then two points on the zero line at bottom and top
            ' elevation, closing the area between curve and axis; it has fillAlpha 50 and is left
            ' out of DXF export.
            phc.addVertex(New sVertexType(basePnt.x, basePnt.y + Me.bottomElevation))
            phc.addVertex(New sVertexType(basePnt.x, basePnt.y + Me.topElevation))
            pcad.addEntity(phc, False)
        End If

        If flagRenderArrows Then
            Dim ni As Integer = 15
            ' Aims at about 15 arrows: Count / 15 is rounded to an Integer, so 100 elements give a
            ' stride of 7 (indices 0 to 98, 15 arrows) and fewer than 8 elements round to 0 and
            ' are clamped to 1.
            Dim sk As Integer = Me.valuesList.Count / ni
            If sk < 1 Then sk = 1
            For i = 0 To Me.valuesList.Count - 1 Step sk
                Dim v0 As New sVertexType(basePnt.x + polarity * Me.valuesList(i).value * scale, basePnt.y + Me.valuesList(i).elevation)
                ' Each arrow runs from the drawn value back to the zero line and uses value only,
                ' never valueDown; the entity returned by addEntity is then set to layerName.
                Dim sl As New slineType(v0, New sVertexType(basePnt.x, basePnt.y + Me.valuesList(i).elevation), "0", "ByLayer")
                Dim flEnt As sEntityGeneric = pcad.addEntity(sl, False)
                flEnt.layer = layerName
                ' Arrow heads go only on lines longer than one text height, so short arrows near
                ' zero stay plain lines.
                If sl.length() > txtHt Then
                    Dim pla As sPolylineType = sl.getArrowHead(txtHt, 30, False)
                    pcad.addEntity(pla, False)
                End If
            Next
        End If

        ' Min and max labels show the values found in the profile loop at their own vertices; only
        ' the minimum label gets alignment 11.
        If flagRenderMinMax Then
            If mnv IsNot Nothing Then
                Dim s As String = String.Format("{0:0.00}", mn)
                Dim th As Double = txtHt / 2
                Dim tm As New sTextType(s, mnv.x, mnv.y - th / 2, CSng(th), 0.0F, "DIMENSIONS", "ByLayer")
                tm.alignment = 11
                pcad.addEntity(tm, False)
            End If

            If mxv IsNot Nothing Then
                Dim s As String = String.Format("{0:0.00}", mx)
                Dim th As Double = txtHt / 2
                Dim tm As New sTextType(s, mxv.x, mxv.y - th / 2, CSng(th), 0.0F, "DIMENSIONS", "ByLayer")
                pcad.addEntity(tm, False)
            End If
        End If
        ' The axis block, when flagRenderAxis is set, comes first in the list, followed by the
        ' diagram block.
        pcblock.Add(pcad)
        Return pcblock
    End Function
End Class

End Namespace

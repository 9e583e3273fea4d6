' Draws a design section's lateral-analysis result diagrams side by side for stage MyN, and adds
' helpers for the same class: building a Boring at an X, deciding whether lateral or push-over
' analysis is needed, measuring the surface angle, copying settings across stages or design
' sections, computing an adjusted Su at a point, and generating pile caps.
' DrawLateralAnalysisResults visits the diagram kinds in a fixed order. Each enabled kind gets its
' own scale from its value range, is drawn at the running horizontal offset tempOffX, and then
' moves that offset on. tempOffX and ScaleDxSide carry over from one block to the next, so the
' wave and flow diagrams can reuse the reaction scale. The overloads that take DS() loop over the
' array and call the single-section version on each entry.
Imports System.Math
Imports HelixPile.HelicalPileResults
Imports HelixPile.PileResults

Partial Module MOD_DesignSection
    Partial Public Class DesignSection

        ''' <summary>
        ''' Draws Helical Pile Results for the DS N, for the input stage number
        ''' </summary>
        Public Sub DrawLateralAnalysisResults(ByRef g As Graphics, ByRef MyN As Integer, ByRef SP As Pile,
                                      ByRef MyDrawResults() As Boolean, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer,
                                      ByRef Width1 As Double, ByRef OffX As Double, ByRef RES As MOD_HelicalPileResults.HelicalPileResults,
                                      ByRef OptShowAxisType As Integer)

            'draw for pile group
            Dim ScaleDx As Double
            Dim ScaleDxSide As Double
            Dim ScaleDy As Double
            Dim tempOffX As Double
            Dim Xmax As Double, Xmin As Double
            ' Fixed gap placed between neighbouring diagrams: 20 divided by MyG.ScaleX, the same
            ' divisor every offset step below uses. For example, a ScaleX of 2 gives a gap of 10.
            Dim tempOffXbase As Double = 20 / MyG.ScaleX

            ' tempOffX starts at 0 as a VB Double default, so the first enabled diagram is drawn
            ' at the base offset.
            If MyDrawResults(PileResultsSelect.Hreact) Then
                'draw pile group reaction distribution
                SP.ReturnMaxMinHreact(MyN, Xmin, Xmax, RES.StressPoints(MyN))
                ' A constant distribution gives a zero range and would divide by zero, so the
                ' scale falls back to -1, which keeps the negative sign. For example, Xmin=-5,
                ' Xmax=15 and Width1=100 give ScaleDxSide=-5, so the full range spans 100.
                If Xmax - Xmin <> 0 Then
                    ScaleDxSide = -Width1 / (Xmax - Xmin)
                Else
                    ScaleDxSide = -1
                End If
                SP.Draw_Pile_LateralSoilReactions(g, MyN, RES.StressPoints(MyN),
                                                  MyG, ScaleDxSide, MyXo, MyYo,
                                                  DrawResultsSettings(PileResultsSelect.Hreact).MyFillBrush, tempOffX, OptShowAxisType)

                ' The tracking call gets the same scale and offset the diagram was drawn with, so
                ' later lookups line up with the plot.
                Call PileResultsTracking.SetFromHreaction(MyN, SP, MyG, ScaleDxSide, MyXo, MyYo, tempOffX)
                ' Because ScaleDxSide is negative, this term is positive. With Xmin=-5, scale -5
                ' and ScaleX 1, the offset moves by 25 plus the gap.
                tempOffX = tempOffX + -Math.Abs(Xmin) * ScaleDxSide / MyG.ScaleX + tempOffXbase
            End If

            Dim Xminwave As Double, Xmaxwave As Double
            ' When reactions are also shown, the wave diagram reuses the reaction scale with its
            ' sign flipped, and Xmin stays the reaction minimum. Otherwise it takes its own
            ' positive scale, and Xmin becomes the wave minimum.
            If MyDrawResults(PileResultsSelect.UWave) Then
                If MyDrawResults(PileResultsSelect.Hreact) Then
                    ScaleDxSide = ScaleDxSide * -1
                Else
                    ' Both the wave and the flow flags are passed, so the range call knows which
                    ' pressures are being drawn.
                    Call DrawHelicalPileResults.SetMaxMinWaveAndFlowPressures(MyDrawResults(PileResultsSelect.UWave), MyDrawResults(PileResultsSelect.UFlow), MyN,
                                       Xminwave, Xmaxwave, RES, OptShowAxisType)
                    If Xmaxwave - Xminwave <> 0 Then
                        ScaleDxSide = Width1 / (Xmaxwave - Xminwave)
                    Else
                        ScaleDxSide = 1
                    End If
                    Xmin = Xminwave
                End If
                SP.Draw_Pile_LateralWaveLoads(g, MyN, RES.StressPoints(MyN),
                                              MyG, ScaleDxSide, MyXo, MyYo,
                                              DrawResultsSettings(PileResultsSelect.UWave).MyFillBrush, tempOffX, OptShowAxisType)

                Call PileResultsTracking.SetFromUwave(MyN, SP, MyG, ScaleDxSide, MyXo, MyYo, tempOffX)
                tempOffX = tempOffX + -Math.Abs(Xmin) * ScaleDxSide / MyG.ScaleX + tempOffXbase
            End If

            Dim Xminflow As Double, Xmaxflow As Double
            If MyDrawResults(PileResultsSelect.UFlow) Then
                ' If the wave block already flipped the reaction scale, it is not flipped again.
                ' When reactions are shown, the flow diagram therefore always ends up with the
                ' positive version of the reaction scale.
                If MyDrawResults(PileResultsSelect.Hreact) Then
                    If Not MyDrawResults(PileResultsSelect.UWave) Then
                        ScaleDxSide = ScaleDxSide * -1
                    End If
                Else
                    Call DrawHelicalPileResults.SetMaxMinWaveAndFlowPressures(MyDrawResults(PileResultsSelect.UWave), MyDrawResults(PileResultsSelect.UFlow), MyN,
                                         Xminflow, Xmaxflow, RES, OptShowAxisType)
                    If Xmaxflow - Xminflow <> 0 Then
                        ScaleDxSide = Width1 / (Xmaxflow - Xminflow)
                    Else
                        ScaleDxSide = 1
                    End If
                    Xmin = Xminflow
                End If
                SP.Draw_Pile_LateralFlowLoads(g, MyN, RES.StressPoints(MyN),
                                              MyG, ScaleDxSide, MyXo, MyYo,
                                              DrawResultsSettings(PileResultsSelect.UFlow).MyFillBrush, tempOffX, OptShowAxisType)

                Call PileResultsTracking.SetFromUFlow(MyN, SP, MyG, ScaleDxSide, MyXo, MyYo, tempOffX)
                tempOffX = tempOffX + -Math.Abs(Xmin) * ScaleDxSide / MyG.ScaleX + tempOffXbase
            End If

            ' Pore pressures are drawn only when their maximum is positive. If all values are zero
            ' or negative, nothing is drawn and the offset does not move.
            If MyDrawResults(PileResultsSelect.Water) Then
                Dim MAXXX As Double = Array_FindMax(RES.StressPoints(MyN).U)
                If MAXXX > 0 Then
                    ScaleDy = Width1 / MAXXX
                    ' The final argument is fixed at 0, whereas the other diagrams receive
                    ' OptShowAxisType.
                    SP.Draw_Pile_WatePressures(g, MyN, RES.StressPoints(MyN),
                                               MyG, ScaleDy, MyXo, MyYo,
                                               DrawResultsSettings(PileResultsSelect.Water).MyFillBrush, tempOffX, 0)
                    ' Since ScaleDy = Width1/MAXXX, this step always works out to the gap minus
                    ' Width1/MyG.ScaleX, whatever MAXXX is.
                    tempOffX = tempOffX + -Math.Abs(MAXXX) * ScaleDy / MyG.ScaleX + tempOffXbase
                End If
            End If

            Dim XmaxM As Double, XminM As Double
            If MyDrawResults(PileResultsSelect.Moment) Then
                'draw pile group moment distribution
                SP.ReturnMaxMinMomentXXbase(MyN, XminM, XmaxM, RES.StressPoints(MyN), Show_CapacityM)

                ' The YY call receives the same ByRef variables that the XX call just filled, so
                ' for axis type 1 its results are the ones used for scaling.
                If OptShowAxisType = 1 Then
                    SP.ReturnMaxMinMomentYY(MyN, XminM, XmaxM, RES.StressPoints(MyN), Show_CapacityM)
                End If

                ' For example, XminM=-40, XmaxM=60 and Width1=100 give ScaleDx=-1.
                If XmaxM - XminM <> 0 Then
                    ScaleDx = -Width1 / (XmaxM - XminM)
                Else
                    ScaleDx = -1
                End If
                ' Next to a reaction, wave or flow diagram, the offset is first pushed right by the
                ' positive moment extent so the two plots do not overlap.
                If MyDrawResults(PileResultsSelect.Hreact) Or MyDrawResults(PileResultsSelect.UWave) Or MyDrawResults(PileResultsSelect.UFlow) Then tempOffX = tempOffX + Math.Abs(XmaxM * ScaleDx / MyG.ScaleX)
                SP.Draw_Pile_Moments(g, MyN, RES.StressPoints(MyN),
                                     MyG, ScaleDx, MyXo, MyYo,
                                     DrawResultsSettings(PileResultsSelect.Moment).MyFillBrush, tempOffX, OptShowAxisType)

                ' The capacity line is drawn in red after the moment diagram, at the same scale
                ' and offset, so it overlays it.
                If Show_CapacityM = True Then
                    SP.Draw_PileCap_Moment(g, MyN, RES.StressPoints(MyN), MyG, ScaleDx, MyXo, MyYo, Brushes.Red, tempOffX, OptShowAxisType)
                End If

                Call PileResultsTracking.SetFromMoment(MyN, SP, MyG, ScaleDx, MyXo, MyYo, tempOffX)

                ' No gap is added after the moment diagram. The next block adds it before drawing.
                ' With XminM=-40, ScaleDx=-1 and ScaleX 1, the offset moves by 40.
                tempOffX = tempOffX + XminM * ScaleDx / MyG.ScaleX
            End If

            Dim XmaxV As Double, XminV As Double
            If MyDrawResults(PileResultsSelect.Shear) Then
                'draw pile group shear
                SP.ReturnMaxMinShear(MyN, XminV, XmaxV, RES.StressPoints(MyN), Show_CapacityV)

                ' Shear falls back to -1 on a zero range, like reactions and moments. The
                ' displacement, rotation and axial blocks below fall back to +1.
                If XmaxV - XminV <> 0 Then
                    ScaleDxSide = -Width1 / (XmaxV - XminV)
                Else
                    ScaleDxSide = -1
                End If
                ' Shear, displacement, rotation and axial diagrams move the offset twice: before
                ' drawing by the max-side extent plus the gap, and after drawing by the min-side
                ' extent. For example, XmaxV=30, XminV=-10 and Width1=100 give a scale of -2.5, a
                ' move of 75 plus the gap before drawing, and a move of 25 after.
                tempOffX = tempOffX + -Math.Abs(XmaxV) * ScaleDxSide / MyG.ScaleX + tempOffXbase
                SP.Draw_Pile_Shears(g, MyN, RES.StressPoints(MyN),
                                   MyG, ScaleDxSide, MyXo, MyYo,
                                   DrawResultsSettings(PileResultsSelect.Shear).MyFillBrush, tempOffX, OptShowAxisType)
                If Show_CapacityV = True Then
                    SP.Draw_PileCap_Shear(g, MyN, RES.StressPoints(MyN), MyG, ScaleDxSide, MyXo, MyYo, Brushes.Brown, tempOffX, OptShowAxisType)
                End If

                Call PileResultsTracking.SetFromShear(MyN, SP, MyG, ScaleDxSide, MyXo, MyYo, tempOffX)

                tempOffX = tempOffX + XminV * ScaleDxSide / MyG.ScaleX
            End If

            Dim XmaxDx As Double, XminDx As Double
            ' Axis type 0 uses X displacements, 1 uses Y, and 2 fills only XmaxDx. In that last
            ' case XminDx keeps its default of 0, so the range is 0 to XmaxDx. Any other axis type
            ' leaves both at 0 and the scale at 1.
            If MyDrawResults(PileResultsSelect.Dx) Then
                'draw lateral displacements
                Select Case OptShowAxisType
                    Case 0 'show base on global axis X and Y
                        SP.ReturnMaxMinDX(MyN, XminDx, XmaxDx, RES.StressPoints(MyN))
                    Case 1
                        SP.ReturnMaxMinDy(MyN, XminDx, XmaxDx, RES.StressPoints(MyN))
                    Case 2
                        SP.ReturnMaxDxMax(MyN, XmaxDx, RES.StressPoints(MyN))
                End Select

                If XmaxDx - XminDx <> 0 Then
                    ScaleDxSide = -Width1 / (XmaxDx - XminDx)
                Else
                    ScaleDxSide = 1
                End If
                tempOffX = tempOffX + -Math.Abs(XmaxDx) * ScaleDxSide / MyG.ScaleX + tempOffXbase
                SP.Draw_Pile_LateralDisplacements(g, MyN, RES.StressPoints(MyN),
                                                  MyG, ScaleDxSide, MyXo, MyYo,
                                                  DrawResultsSettings(PileResultsSelect.Dx).MyFillBrush, tempOffX, OptShowAxisType)
                tempOffX = tempOffX + XminDx * ScaleDxSide / MyG.ScaleX
            End If

            Dim XmaxDz As Double, XminDz As Double
            ' The vertical-displacement range is the same for every axis type. Only the draw call
            ' receives OptShowAxisType.
            If MyDrawResults(PileResultsSelect.Dz) Then
                'draw vertical displacements
                SP.ReturnMaxMinDZ(MyN, XminDz, XmaxDz, RES.StressPoints(MyN))
                If XmaxDz - XminDz <> 0 Then
                    ScaleDxSide = -Width1 / (XmaxDz - XminDz)
                Else
                    ScaleDxSide = 1
                End If
                tempOffX = tempOffX + -Math.Abs(XmaxDz) * ScaleDxSide / MyG.ScaleX + tempOffXbase
                SP.Draw_Pile_VerticalDisplacement(g, MyN, RES.StressPoints(MyN),
                                                  MyG, ScaleDxSide, MyXo, MyYo,
                                                  DrawResultsSettings(PileResultsSelect.Dz).MyFillBrush, tempOffX, OptShowAxisType)
                tempOffX = tempOffX + XminDz * ScaleDxSide / MyG.ScaleX
            End If

            Dim XmaxRot As Double, XminRot As Double
            ' The rotation range is chosen the same way as the displacement range: X, Y, or a
            ' maximum only with the minimum left at 0.
            If MyDrawResults(PileResultsSelect.Rotation) Then
                Select Case OptShowAxisType
                    Case 0 'show base on global axis X and Y
                        SP.ReturnMaxMinRX(MyN, XminRot, XmaxRot, RES.StressPoints(MyN))
                    Case 1
                        SP.ReturnMaxMinRY(MyN, XminRot, XmaxRot, RES.StressPoints(MyN))
                    Case 2
                        SP.ReturnMaxRotMax(MyN, XmaxRot, RES.StressPoints(MyN))
                End Select
                ' Both ends pass through DEG before the range is taken, so the scale and every
                ' offset step use the converted values.
                XmaxRot = DEG(XmaxRot)
                XminRot = DEG(XminRot)
                If XmaxRot - XminRot <> 0 Then
                    ScaleDxSide = -Width1 / (XmaxRot - XminRot)
                Else
                    ScaleDxSide = 1
                End If
                tempOffX = tempOffX + -Math.Abs(XmaxRot) * ScaleDxSide / MyG.ScaleX + tempOffXbase
                SP.Draw_Pile_LateralRotations(g, MyN, RES.StressPoints(MyN), MyG, ScaleDxSide, MyXo, MyYo, DrawResultsSettings(PileResultsSelect.Rotation).MyFillBrush, tempOffX, OptShowAxisType)
                tempOffX = tempOffX + XminRot * ScaleDxSide / MyG.ScaleX
            End If

            Dim XmaxP As Double, XminP As Double
            ' The DesignCoeff flag goes to both the range call and the draw call, so the scale
            ' matches the values that are drawn.
            If MyDrawResults(PileResultsSelect.Axial) Then
                'draw pile group axial load distribution
                SP.ReturnMaxMinP(MyN, XminP, XmaxP, RES.StressPoints(MyN), MyDrawResults(PileResultsSelect.DesignCoeff))
                If XmaxP - XminP <> 0 Then
                    ScaleDxSide = -Width1 / (XmaxP - XminP)
                Else
                    ScaleDxSide = 1
                End If
                tempOffX = tempOffX + -Math.Abs(XmaxP) * ScaleDxSide / MyG.ScaleX + tempOffXbase
                SP.Draw_Pile_AxialLoadDistribution(g, MyN, RES.StressPoints(MyN),
                                                   MyG, ScaleDxSide, MyXo, MyYo,
                                                   DrawResultsSettings(PileResultsSelect.Axial).MyFillBrush, tempOffX, MyDrawResults(PileResultsSelect.DesignCoeff))
                tempOffX = tempOffX + XminP * ScaleDxSide / MyG.ScaleX
            End If

            'draw pile group side share distribution
            Dim ScaleDxside2 As Double
            Dim XmaxSide As Double, XminSide As Double
            ' Side shear and Su/c share one positive scale, ScaleDxside2. When both are shown, the
            ' range is the union of the two: the side-shear range is saved, the Su/c range is read
            ' into the same variables, and the Min/Max merge combines them.
            If MyDrawResults(PileResultsSelect.Side) Or MyDrawResults(PileResultsSelect.SuOrC) Then
                If MyDrawResults(PileResultsSelect.Side) Then Call SP.ReturnMaxMinSideShear(MyN, XminSide, XmaxSide, RES.StressPoints(MyN))
                ' Every statement after Then on this single-line If runs only when SuOrC is shown.
                ' If Side is off, the saved values are the 0 defaults, so the merged range always
                ' includes 0.
                If MyDrawResults(PileResultsSelect.SuOrC) Then Dim Xminx = XminSide : Dim Xmaxx = XmaxSide : Call SP.ReturnMaxMinSuOrC(MyN, XminSide, XmaxSide, RES.StressPoints(MyN)) : XminSide = Min(XminSide, Xminx) : XmaxSide = Max(XmaxSide, Xmaxx)
                ' Enlarging the top of the range by 25% leaves headroom. For example, a range of 0
                ' to 40 becomes 0 to 50, so with Width1=100 the scale is 2 and the 40 peak spans
                ' 80.
                XmaxSide = XmaxSide * 1.25

                If XmaxSide - XminSide <> 0 Then
                    ScaleDxside2 = Width1 / (XmaxSide - XminSide)
                Else
                    ScaleDxside2 = 1
                End If

                tempOffX = tempOffX + tempOffXbase
                ' Su/c is drawn before side shear, so side shear is painted over it. Only side
                ' shear is registered for tracking.
                If MyDrawResults(PileResultsSelect.SuOrC) Then SP.Draw_Pile_SuOrC(g, MyN, RES.StressPoints(MyN), MyG, ScaleDxside2, MyXo, MyYo, DrawResultsSettings(PileResultsSelect.SuOrC).MyFillBrush, tempOffX)
                If MyDrawResults(PileResultsSelect.Side) Then
                    SP.Draw_Pile_SideShear(g, MyN, RES.StressPoints(MyN), MyG, ScaleDxside2, MyXo, MyYo, DrawResultsSettings(PileResultsSelect.Side).MyFillBrush, tempOffX)
                    Call PileResultsTracking.SetFromSideShear(MyN, SP, MyG, ScaleDxside2, MyXo, MyYo, tempOffX)
                End If
                ' When the range is nonzero, this step equals Width1/MyG.ScaleX.
                tempOffX = tempOffX + Math.Abs(XmaxSide - XminSide) * ScaleDxside2 / MyG.ScaleX
            End If

        End Sub


        ''' <summary>
        ''' Builds a new Boring for position X at stage MyN. In custom line mode it is generated
        ''' from the first layer line using P3. Otherwise it is filled by copying
        ''' Borings(BoringIndex), and its surface elevation is optionally adjusted. Soil zones are
        ''' applied last in both modes whenever any exist.
        ''' </summary>
        Public Function BoringAtX(ByRef X As Double, ByRef MyN As Integer, ByRef MySoils As List(Of Soil),
                                  ByRef Borings As List(Of Boring), ByRef P3 As Project3D_Deep,
                                         Optional ByVal AdjustSurfaceELS As Boolean = False) As Boring
            'returns the boring at X for the input boring (for boundary stage only)

            'can adjust boring soil surfaces to future surface elevations if input

            Dim MyB As New Boring(False, False) 'could be just surface elevation too
            If UseCustomLineMode = True Then
                'get boring from layer line
                Call LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, Me, MyB, MySoils, P3)

            Else
                If AdjustSurfaceELS = False Then
                    Call Borings(BoringIndex).CopyTo(MyB, False, False)
                Else
                    ' The copy is the same in both branches. Only this branch then adjusts the
                    ' copied boring to the stage's general surface elevation at X.
                    Call Borings(BoringIndex).CopyTo(MyB, False, False)

                    'adjust for future surface EL
                    Dim MySurfEL As Double = Y_SurfaceGeneral(MyN, X, Me, P3)
                    Call MyB.AdjustBoringForSurfaceElevation(MySurfEL)
                End If
            End If

            'apply Soil Zones (should have already been applied before)
            If SoilZones.Count > 0 Then Call SoilZone.AdjustBoringForZones(MyB, MyN, X, MySoils, SoilZones)


            Return MyB
        End Function
        ''' <summary>
        ''' Unlike the overload above, this one always uses Project3D, takes the surface from
        ''' Y_SurfaceNoWalls for Stages(MyN), trims the copied layers to that surface, and applies
        ''' no soil zones. Every GoTo out simply jumps to the Return.
        ''' </summary>
        Public Function BoringAtX(ByRef X As Double, ByRef MyN As Integer, ByRef MySoils As List(Of Soil)) As Boring
            'returns the boring at X for the input boring (for boundary stage only)

            Dim MyB As New Boring(False, False) 'could be just surface elevation too
            If UseCustomLineMode = True Then
                'get boring from layer line
                Call LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, Me, MyB, MySoils, Project3D)
                GoTo out

            Else
                Call Project3D.Borings(BoringIndex).CopyTo(MyB, False, False)

                Dim SurfEL As Double = Y_SurfaceNoWalls(MyN, X, Stages(MyN))

                Dim I As Integer
                ' A single-layer boring still writes MyLayers(1) and MyLayers(0), so the layer
                ' list must hold at least two entries.
                If MyB.Nlayers = 1 Then
                    MyB.MyLayers(0 + 1).EL = SurfEL
                    MyB.MyLayers(0).EL = SurfEL
                ElseIf SurfEL > MyB.MyLayers(3 - 1).EL Then
                    MyB.MyLayers(0 + 1).EL = SurfEL
                    MyB.MyLayers(0).EL = SurfEL
                    GoTo out
                Else
                    For I = MyB.Nlayers To 2 Step -1
                        If SurfEL <= MyB.EL(I) Then
                            MyB.MyLayers(I).EL = SurfEL
                            MyB.MyLayers(0).EL = SurfEL
                            ' Removing from the highest index downward keeps the indices still to
                            ' be removed in place. For example, with I=3, entry 2 is removed and
                            ' then entry 1, so the old entry 3 ends up at index 1.
                            For L1 = I - 1 To 1 Step -1
                                MyB.MyLayers.RemoveAt(L1)
                            Next
                            GoTo out
                        End If
                    Next I
                End If
            End If
out:
            Return MyB
        End Function


        ''' <summary>
        ''' Returns True as soon as any pile support has a nonzero minimum or maximum total X or Y
        ''' load at any index, or any stage uses push-over analysis. Any runtime error jumps to
        ''' errorhandler, where the function ends without a Return and so yields the Boolean
        ''' default, False.
        ''' </summary>
        Public Function LateralAnalysisToBePerformed() As Boolean
            On Error GoTo errorhandler
            For Each SP In PileSupports
                Dim I1 As Integer
                ' The X loop is bounded by the upper bound of TotalLoadXmax but also indexes
                ' TotalLoadXmin, so both arrays need at least that length. The Y loop works the
                ' same way.
                For I1 = 0 To SP.MyLoads.TotalLoadXmax.GetUpperBound(0)
                    If Not SP.MyLoads.TotalLoadXmin(I1) = 0 Or Not SP.MyLoads.TotalLoadXmax(I1) = 0 Then
                        Return True
                    End If
                Next I1
                For I1 = 0 To SP.MyLoads.TotalLoadYmax.GetUpperBound(0)
                    If Not SP.MyLoads.TotalLoadYmin(I1) = 0 Or Not SP.MyLoads.TotalLoadYmax(I1) = 0 Then
                        Return True
                    End If
                Next I1
            Next
            For Each MyST In Stages()
                If MyST.HelicalSettings.LateralAssume.AnalysisType = LateralAnalysisSelect.PushOverAnalysis Then Return True
            Next
errorhandler:
        End Function
        ''' <summary>
        ''' True when any design section in DS needs lateral analysis. An empty array has an upper
        ''' bound of -1, so the loop never runs and the result is False.
        ''' </summary>
        Public Function LateralAnalysisToBePerformed(ByRef DS() As DesignSection) As Boolean
            For j = 0 To DS.GetUpperBound(0)
                If DS(j).LateralAnalysisToBePerformed = True Then
                    Return True
                End If
            Next
        End Function
        ''' <summary>
        ''' Checks only the X loads, at a single stage index. IN2 clamps MyN to the last load entry;
        ''' for example, arrays 0..3 and MyN=5 give IN2=3. Errors yield False.
        ''' </summary>
        Public Function LateralAnalysisToBePerformed(ByRef MyN As Integer) As Boolean
            On Error GoTo errorhandler
            For Each SP In PileSupports
                Dim IN2 = Min(SP.MyLoads.TotalLoadXmax.GetUpperBound(0), MyN)
                Dim I1 As Integer
                For I1 = 0 To SP.MyLoads.TotalLoadXmax.GetUpperBound(0)
                    If Not SP.MyLoads.TotalLoadXmin(IN2) = 0 Or Not SP.MyLoads.TotalLoadXmax(IN2) = 0 Then
                        Return True
                    End If
                Next I1
            Next
errorhandler:
        End Function
        ''' <summary>
        ''' The slope between the general surface elevations at MyX1 and MyX2 for stage MyN goes
        ''' through Atan, so the result lies strictly between -π/2 and π/2. For example, Y=10 at X=0
        ''' and Y=15 at X=5 give Atan(1)=π/4. Equal X values or an error leave the default of 0.
        ''' </summary>
        Public Function ReturnSurfaceAngleAtX(ByRef MyN As Integer, ByRef MyX1 As Double, ByRef MyX2 As Double) As Double
            'returns slope angle in radians for current Stage
            On Error GoTo errorhandler
            If Not MyX1 = MyX2 Then
                Dim Y1 As Double = Y_SurfaceGeneral(MyN, MyX1, Me)
                Dim Y2 As Double = Y_SurfaceGeneral(MyN, MyX2, Me)
                ReturnSurfaceAngleAtX = Math.Atan((Y2 - Y1) / (MyX2 - MyX1))
            End If
errorhandler:
        End Function

        ''' <summary>
        ''' True if any stage is set to push-over lateral analysis. No stages, or an error, give
        ''' False.
        ''' </summary>
        Public Function PushOverLateralAnalysisToBePerformed() As Boolean
            On Error GoTo errorhandler
            For ST = 0 To Stages.Count - 1
                If Stages(ST).HelicalSettings.LateralAssume.AnalysisType = LateralAnalysisSelect.PushOverAnalysis Then
                    Return True
                End If
            Next
errorhandler:
        End Function
        Public Sub ApplySameFShelicalToAllStages(ByRef tempFSshaft As Double, ByRef tempFSbearing As Double)
            Dim I1 = Stages.Count - 1
            ' The loop bound is evaluated once, before I1 is reset to 0, so it stays Count-1. With
            ' no stages it is -1 and nothing runs.
            For I1 = 0 To I1
                Stages(I1).HelicalSettings.FS_HelicalShaft = tempFSshaft
                Stages(I1).HelicalSettings.FS_HelicalBearing = tempFSbearing
            Next
        End Sub
        ''' <summary>
        ''' Applies the same shaft and bearing factors to every stage of every section in DS.
        ''' </summary>
        Public Sub ApplySameFShelicalToAllStages(ByRef tempFSshaft As Double, ByRef tempFSbearing As Double, ByRef DS() As DesignSection)
            Dim I1 = DS.GetUpperBound(0)
            For I1 = 0 To I1
                DS(I1).ApplySameFShelicalToAllStages(tempFSshaft, tempFSbearing)
            Next
        End Sub
        Public Sub ApplySamePileSectionToAll(ByRef MyIndx As Integer)
            ' A section with no pile-support list is skipped, while an empty list simply runs no
            ' iterations.
            If PileSupports Is Nothing Then Exit Sub
            Dim I1 = PileSupports.Count - 1
            For I1 = 0 To I1
                PileSupports(I1).MyPile.Index = MyIndx
            Next
        End Sub
        Public Sub ApplySamePileSectionToAll(ByRef MyIndx As Integer, ByRef DS() As DesignSection)
            Dim I1 = DS.GetUpperBound(0)
            For I1 = 0 To I1
                DS(I1).ApplySamePileSectionToAll(MyIndx)
            Next
        End Sub
        ''' <summary>
        ''' Sets PerformDepthAnalysis on every stage of every design section in DS.
        ''' </summary>
        Public Sub ApplyOptimizeDepthToAll(ByRef VAL As Boolean, ByRef DS() As DesignSection)
            Dim I1 = DS.GetUpperBound(0)
            For I1 = 0 To I1
                For I2 = 0 To DS(I1).Stages.Count - 1
                    DS(I1).Stages(I2).HelicalSettings.PerformDepthAnalysis = VAL
                Next
            Next
        End Sub
        ''' <summary>
        ''' Starts at True and drops to False at the first stage whose helical settings differ from
        ''' the recommendation of the first pile support's pile. No stages gives True. PileSupports
        ''' must have at least one entry.
        ''' </summary>
        Public Function NHsettingsAreSuggested() As Boolean
            NHsettingsAreSuggested = True
            For I2 = 0 To Stages.Count - 1
                If PileSupports(0).MyPile.RecommendedNHmethodsAreSame(Stages(I2).HelicalSettings) = False Then
                    NHsettingsAreSuggested = False
                    Exit For
                End If
            Next
        End Function
        ''' <summary>
        ''' Applies the first pile support's recommended methods to every stage's helical settings.
        ''' </summary>
        Public Sub ApplyAxialGeoSuggestedSettings()
            For I2 = 0 To Stages.Count - 1
                PileSupports(0).MyPile.ApplyRecommendedNHmethods(Stages(I2).HelicalSettings)
            Next
        End Sub

        ''' <summary>
        ''' True when any stage uses a user-specified bearing value. Otherwise the Boolean default,
        ''' False, is returned.
        ''' </summary>
        Public Function UsesUserDefinedBearing() As Boolean
            For i = 0 To Stages.Count - 1
                If Stages(i).HelicalSettings.BearingCapacityFormulation = BearingFormulation.UserSpecifiedValue Then Return True
            Next
        End Function
        ''' <summary>
        ''' True when any design section in DS reports a user-defined bearing.
        ''' </summary>
        Public Function UsesUserDefinedBearing(ByRef DS() As DesignSection) As Boolean
            For t1 = 0 To DS.GetUpperBound(0)
                If DS(t1).UsesUserDefinedBearing Then Return True
            Next
        End Function


        ''' <summary>
        ''' Starts from MySoil.c. For any undrained analysis other than c_Undrained, clay at or
        ''' below the surface may get a stress-dependent Su, and the result is then divided by a
        ''' strength factor from the soil code. Points above the surface skip the stress step but
        ''' can still be factored.
        ''' </summary>
        Public Function SoilSuAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double,
                                     ByRef MyST As Stage, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                     ByRef tempUserCode As General_SoilCode, ByRef UseRadians As Boolean,
                                     ByRef UseSlopeSearchCode As Boolean, ByRef MySoil As Soil, ByRef DS As DesignSection) As Double
            'returns adjusted Su at X,Y,Z considering water table and Geometry

            Dim fSU_DSS As Double, fSUDnvrd As Double
            SoilSuAt_XYZ = MySoil.c
            If Not MyST.UndrainedAnalysis = UndrainedAnalysisType.c_Undrained Then
                Dim EL_Surface As Double, Uh As Double, F_Su As Double, UseN = 0
                ' The vertical stress is evaluated at stage 0 unless the section updates Su at
                ' every stage.
                If DS.UpdateSuAtEveryStage = True Then UseN = MyN
                EL_Surface = Y_SurfaceGeneral(MyN, X, DS)

                If Z <= EL_Surface Then
                    Dim EL_Water As Double = MODwater.Water_EL(MyN, X, DS, Nothing)
                    ' Pore pressure is computed only below the water elevation. Above it, Uh keeps
                    ' its 0 default.
                    If Z < EL_Water Then
                        Uh = MODwater.Water_UatXYZ(MyN, DS, X, Z, Z, DS.ProjectInfo)
                    End If
                    Dim SvTotal_Eff_Uhead_Ueq As Double
                    SvTotal_Eff_Uhead_Ueq = SVE(UseN, X, Z, EL_Water, Uh, MyB, True,
                                                DS.ProjectInfo.UnitSystem, MySoils,
                                                DS, False, DS.UseCustomLineMode,
                                                tempUserCode, False, Project3D)

                    Dim Suadj As Double

                    If MySoil.SoilType = SoilTypeSelect.CLAY Then
                        Select Case MyST.UndrainedAnalysis
                            Case UndrainedAnalysisType.c_Undrained
                                'note Sumin=SU*Esu/1.25
                                SoilSuAt_XYZ = MySoil.c
                            Case UndrainedAnalysisType.c_Su_DSS
                                ' Su grows linearly with the stress value divided by ConvC and is
                                ' clamped to the range 0 to MySoil.Su. For example, SuStart 10,
                                ' slope 0.25, stress 200 and ConvC 1 give 60, which is capped to
                                ' an Su of 50.
                                Suadj = MySoil.SuStart + MySoil.fClaySVEslope * SvTotal_Eff_Uhead_Ueq / DS.ProjectInfo.ConvC
                                Suadj = Min(Suadj, MySoil.Su) 'can't exceed undrained triaxial strength
                                Suadj = Max(Suadj, 0)

                                SoilSuAt_XYZ = Suadj
                            Case UndrainedAnalysisType.c_Su_UU
                                ' Under UU, only soils flagged as undrained get the stress-based
                                ' Su. The others keep c.
                                If MySoil.IsUndrained = True Then
                                    Suadj = MySoil.SuStart + MySoil.fClaySVEslope * SvTotal_Eff_Uhead_Ueq / DS.ProjectInfo.ConvC
                                    Suadj = Min(Suadj, MySoil.Su) 'can't exceed undrained triaxial strength
                                    Suadj = Max(Suadj, 0)

                                    SoilSuAt_XYZ = Suadj
                                End If
                        End Select
                    End If
                End If


                If MyST.UseMultipleCodes = False Then
                    ' With a single code, the code factor is used only when the soil takes part in
                    ' variation and the stage uses a soil code. Otherwise Exit Function returns
                    ' the Su computed so far, unfactored. Slope-search mode instead takes the
                    ' factor from the first SlopeSR entry's code.
                    If UseSlopeSearchCode = False Then
                        If MySoil.UseInVariation And MyST.SoilCode_Use Then
                            fSU_DSS = SoilCodes(MyST.SoilCode_Index).S(0 + MyST.SoilCode_Case).F_Su
                        Else
                            Exit Function
                        End If
                    Else
                        fSU_DSS = SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_Su
                    End If
                    ' F_Su stays 1 unless the soil is clay under DSS, or under UU and undrained.
                    ' For example, an Su of 50 with F_Su 1.25 becomes 40.
                    F_Su = 1
                    If MySoil.SoilType = SoilTypeSelect.CLAY Then
                        Select Case MyST.UndrainedAnalysis
                            Case UndrainedAnalysisType.c_Undrained
                                F_Su = fSUDnvrd
                            Case UndrainedAnalysisType.c_Su_DSS
                                F_Su = fSU_DSS
                            Case UndrainedAnalysisType.c_Su_UU
                                If MySoil.IsUndrained = True Then
                                    F_Su = fSU_DSS
                                End If
                        End Select
                    End If
                    SoilSuAt_XYZ = SoilSuAt_XYZ / F_Su
                Else
                    ' With multiple codes, the factor comes from the first case of tempUserCode,
                    ' and soils outside variation keep their unfactored Su.
                    If MySoil.UseInVariation And MyST.UseMultipleCodes Then
                        F_Su = 1
                        fSU_DSS = tempUserCode.S(0).F_Su
                        If MySoil.SoilType = SoilTypeSelect.CLAY Then
                            Select Case MyST.UndrainedAnalysis
                                Case UndrainedAnalysisType.c_Undrained
                                    F_Su = fSUDnvrd
                                Case UndrainedAnalysisType.c_Su_DSS
                                    F_Su = fSU_DSS
                                Case UndrainedAnalysisType.c_Su_UU
                                    If MySoil.IsUndrained = True Then
                                        F_Su = fSU_DSS
                                    End If
                            End Select
                        End If
                        SoilSuAt_XYZ = SoilSuAt_XYZ / F_Su
                    End If

                End If
            End If
        End Function

        ''' <summary>
        ''' Builds a new Footing from a copy of the first pile support's pile, optionally changed to
        ''' the requested helical or non-helical type. The footing is given the requested shape, and
        ''' then plate positions, elevation and pile coordinates are set.
        ''' </summary>
        Public Function PileCapWizard(ByRef MyShape As Integer, ByRef r1 As Double, ByRef Bx As Double, ByRef By As Double, ByRef z As Double,
                                      ByRef nx As Integer, ByRef ny As Integer, ByRef Champher As Double, ByRef SpaceFactor As Double,
                                      ByRef Xcap As Double, ByRef Ycap As Double, ByRef UseDSpile As Boolean, ByRef PileL As Double,
                                      ByRef GenPileType As Integer, ByRef HelIndx As Integer, ByRef NonHelxInteger As Integer,
                                      ByVal UsePileSpacingB As Boolean) As Footing
            ' EdgeDist is 1.5 and becomes 0.5 when UnitSystem is above 1. Only the circular cap
            ' uses it.
            Dim EdgeDist As Double = 1.5
            If ProjectInfo.UnitSystem > 1 Then EdgeDist = 0.5

            Dim tempPile As New Pile
            PileSupports(0).Copy(tempPile, True, True)
            ' When UseDSpile is True, or GenPileType is not 0, 1 or 2, the copied pile is used as
            ' it is.
            If UseDSpile = False Then
                Select Case GenPileType
                    Case 1
                        tempPile.MyPile.Index = HelIndx
                        tempPile.MyPile.GeneralType = 1
                    Case 0
                        tempPile.MyPile.GeneralType = 0
                        tempPile.MyPile.Index = NonHelxInteger
                        If tempPile.MyPile.Li.Count > 0 Then
                            ' Segments are removed from the end down to index 1, leaving only
                            ' Li(0). Li(0) itself is then written, so the list needs at least one
                            ' entry. For example, PileL=30 gives Lfix 29 and Lfree 1.
                            For I1 = tempPile.MyPile.Li.Count - 1 To 1 Step -1
                                tempPile.MyPile.Li.RemoveAt(I1)
                            Next
                        End If
                        tempPile.MyPile.Li(0).Lf = PileL
                        tempPile.MyPile.Li(0).NonHelicalIndex = NonHelxInteger
                        tempPile.MyPile.Lfix = PileL - 1
                        tempPile.MyPile.Lfree = 1
                    Case 2
                        tempPile.MyPile.GeneralType = 2
                        tempPile.MyPile.Index = NonHelxInteger
                        If tempPile.MyPile.Li.Count > 0 Then
                            For I2 = tempPile.MyPile.Li.Count - 1 To 1 Step -1
                                tempPile.MyPile.Li.RemoveAt(I2)
                            Next
                        End If
                        tempPile.MyPile.Li(0).Lf = PileL
                        tempPile.MyPile.Li(0).NonHelicalIndex = NonHelxInteger
                        tempPile.MyPile.Lfix = PileL - 1
                        tempPile.MyPile.Lfree = 1
                End Select
            End If

            Dim tempF As Footing = Nothing
            ' MyShape must be 0, 1 or 2, because tempF is used without a check after the Select.
            ' The rectangular cap uses either the fixed Bx/By dimensions or the spacing factor,
            ' and the circular cap takes a diameter of 2*r1.
            Select Case MyShape
                Case 0
                    If UsePileSpacingB = False Then
                        tempF = GenRectPileCapFixedDimensions(nx, ny, Bx, By, tempPile.MyPile)
                    Else
                        tempF = GenRectPileCapIfNotExists(nx, ny, SpaceFactor, tempPile.MyPile)
                    End If
                    tempF.Shape = 0
                Case 1
                    tempF = GenPileCapCircular(2 * r1, SpaceFactor, EdgeDist, tempPile.MyPile, Xcap, Ycap)
                    tempF.Shape = 1
                Case 2
                    tempF = GenPileCapTriangular(Bx, By, Champher, tempPile.MyPile, Xcap, Ycap)
                    tempF.Shape = 2
            End Select

            ' Helical piles in the new cap get their plate positions generated from
            ' Project3D.HelicalAnchors.
            For Each FP In tempF.Piles
                If FP.MyPile.IsHelical() Then
                    FP.MyPile.MyPile.GeneratePlatePositions(True, Project3D.HelicalAnchors)
                End If
            Next

            ' The cap elevation is set before ResetPileXYZ, so the pile coordinates are computed
            ' with the final z.
            tempF.z = z
            tempF.ResetPileXYZ(Project3D)
            Return tempF
        End Function

        ''' <summary>
        ''' Adds a pile cap. Does nothing if a footing already exists
        ''' </summary>
        Public Sub AddPileCapIfNotExists(ByRef nX As Integer, ByRef ny As Integer)
            If Footings.Count > 0 Then Exit Sub
            ' The cap uses nX by ny piles, with 3 passed in the SpaceFactor position as in the call
            ' above.
            Dim tempF As Footing = GenRectPileCapIfNotExists(nX, ny, 3, Me.PileSupports(0).MyPile)
            ' The new cap becomes the only footing, since this point is reached only when the list
            ' was empty.
            Footings.Add(tempF)
        End Sub

    End Class

End Module

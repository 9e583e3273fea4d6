''' <summary>
''' Keeps one TrackGraph per pile result curve (moment, shear, displacements, soil reaction, wave
''' load, capacities, torque, side shear) in a single module-level instance, so that drawn result
''' plots can react to the mouse. The SetFrom methods copy one stage's result arrays from a Pile
''' into plain Double arrays and hand them, with the plot origin and scale, to the TrackGraph, which
''' fills the Xpixel, Ypixel, TrackVal and MyDetect data read later. PileResultTracks_DetectDraw
''' then takes the mouse position, highlights each enabled curve under the cursor and draws a
''' cross-hair with a value label at the point the track returns. IsDetected and ChangeIsDetected
''' work on the IsSelected and InitStateDetect flags of the tracks to report a hit and a change in
''' selection. For the detection to reflect a stage, the SetFrom methods for that stage run first,
''' because the detection calls only read what they stored.
''' </summary>
Module MOD_PileResultsTracker
    ''' <summary>
    ''' Single shared instance: every SetFrom call and every detection call in the program goes
    ''' through this object, so the last SetFrom call for a track decides what the mouse tracking
    ''' shows.
    ''' </summary>
    Public PileResultsTracking As New PileResultsTracker
    ''' <summary>
    ''' Each public field is the track for one result curve, and DetectAndDrawPaths,
    ''' DetectDrawValueTracker and IsDetected pick them through the matching ResultType flag in the
    ''' MyDrawResults array.
    ''' </summary>
    Class PileResultsTracker
        Public Torque As TrackGraph
        Public M As TrackGraph
        Public V As TrackGraph
        Public P As TrackGraph
        Public DX As TrackGraph
        ''' <summary>
        ''' Lateral soil reaction track; SetFromUFlow also writes into this same field, so SH holds
        ''' whichever of the two was set last.
        ''' </summary>
        Public SH As TrackGraph
        Public u As TrackGraph
        Public tF As TrackGraph
        Public DY As TrackGraph
        Public GEOALL As TrackGraph
        Public GEOULT As TrackGraph
        Public tF_shaft As TrackGraph
        Public uWave As TrackGraph
        ''' <summary>
        ''' Creates a TrackGraph for every field up front so the detection methods can dereference
        ''' each track; the SetFrom methods still re-create a track whose field has been set to
        ''' Nothing.
        ''' </summary>
        Public Sub New()
            Torque = New TrackGraph("Installation Torque")
            M = New TrackGraph("Moment")
            V = New TrackGraph("Shear")
            P = New TrackGraph("Axial load")
            DX = New TrackGraph("Lateral displacement")
            SH = New TrackGraph("Lateral soil reaction")
            u = New TrackGraph("Water pressure")
            tF = New TrackGraph("Shear resistance")
            DY = New TrackGraph("Settlement")
            GEOALL = New TrackGraph("Allowable geotechnical capacity")
            GEOULT = New TrackGraph("Ultimate geotechnical capacity")
            tF_shaft = New TrackGraph("Shaft side shear")
            uWave = New TrackGraph("Wave load")
            M = New TrackGraph("Moment")
            V = New TrackGraph("Shear")
            P = New TrackGraph("Axial load")
            DX = New TrackGraph("Lateral displacement")
            SH = New TrackGraph("Lateral soil reaction")
            u = New TrackGraph("Water pressure")
            tF = New TrackGraph("Shear resistance")
            DY = New TrackGraph("Settlement")
            tF_shaft = New TrackGraph("Side shear")
        End Sub

        ''' <summary>
        ''' Loads the lateral soil reaction of stage MyN into SH as a rotated graph drawn along the
        ''' pile's stress-point X and Z coordinates.
        ''' </summary>
        Public Sub SetFromHreaction(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef SCLRESULT As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Double)
            If SH Is Nothing Then SH = New TrackGraph("Lateral soil reaction")

            ' The detection path is created empty when missing because its GRP member is passed
            ' into SetFromRotatedGraph below.
            If SH.MyDetect Is Nothing Then SH.MyDetect = New DetectionPath(0, 0, 0, 0)
            ' The buffer has one slot per stress point; when Z is empty the upper bound is -1, the
            ' array has no elements and the loop does not run.
            Dim HREStop(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double
            For i = 0 To MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)
                ' PYpileRES is indexed with the bounds of Z, so it needs at least as many entries
                ' as Z or this line throws.
                HREStop(i) = MyP.MyRes.StressPoints(MyN).PYpileRES(i).HReaction_XX
            Next

            ' X and Z give the path of the pile in the plot, HREStop gives the value drawn at each
            ' point, and SCLRESULT and Offset size and shift the drawn result.
            SH.SetFromRotatedGraph(SH.MyDetect.GRP, MyP.MyRes.StressPoints(MyN).X,
                                   MyP.MyRes.StressPoints(MyN).Z, MyG, SCLRESULT, Xo,
                                   Yo, Offset, 2, HREStop)
        End Sub

        ''' <summary>
        ''' Builds the moment track for stage MyN, passing both the top and bottom moment of each
        ''' stress point so the graph gets two values per point.
        ''' </summary>
        Public Sub SetFromMoment(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef SCLRESULT As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Double)
            If M Is Nothing Then M = New TrackGraph("Moment")
            If M.MyDetect Is Nothing Then M.MyDetect = New DetectionPath(0, 0, 0, 0)
            ' Both buffers share the length of Z so entry i of each lines up with stress point i.
            Dim MTOPstop(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double
            Dim MBOTstop(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double
            For i = 0 To MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)
                MTOPstop(i) = MyP.MyRes.StressPoints(MyN).PYpileRES(i).MTOP_XX
                MBOTstop(i) = MyP.MyRes.StressPoints(MyN).PYpileRES(i).MBOT_XX
            Next


            ' MTOPstop and MBOTstop are passed in this order, top before bottom, and swapping them
            ' changes which end of each segment gets which moment.
            M.SetFromRotatedGraph(M.MyDetect.GRP, MyP.MyRes.StressPoints(MyN).X,
                                  MyP.MyRes.StressPoints(MyN).Z, MyG, SCLRESULT, Xo,
                                  Yo, Offset, 2, MTOPstop, MBOTstop)
        End Sub
        ''' <summary>
        ''' Same pattern as SetFromMoment but with the top and bottom shear of each stress point,
        ''' stored in V.
        ''' </summary>
        Public Sub SetFromShear(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef SCLRESULT As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Double)
            If V Is Nothing Then V = New TrackGraph("Shear")
            If V.MyDetect Is Nothing Then V.MyDetect = New DetectionPath(0, 0, 0, 0)
            Dim VTOPstop(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double
            Dim VBOTstop(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double
            For i = 0 To MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)
                VTOPstop(i) = MyP.MyRes.StressPoints(MyN).PYpileRES(i).VTOP_XX
                VBOTstop(i) = MyP.MyRes.StressPoints(MyN).PYpileRES(i).VBOT_XX
            Next

            V.SetFromRotatedGraph(V.MyDetect.GRP, MyP.MyRes.StressPoints(MyN).X,
                                  MyP.MyRes.StressPoints(MyN).Z, MyG, SCLRESULT, Xo,
                                  Yo, Offset, 2, VTOPstop, VBOTstop)
        End Sub
        ''' <summary>
        ''' Loads the lateral displacement DX of each stress point of stage MyN into the DX track as
        ''' a rotated graph with one value per point.
        ''' </summary>
        Public Sub SetFromDX(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef SCLRESULT As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Double)
            If DX Is Nothing Then DX = New TrackGraph("Shear")
            If DX.MyDetect Is Nothing Then DX.MyDetect = New DetectionPath(0, 0, 0, 0)
            Dim DXstop(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double

            For i = 0 To MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)
                DXstop(i) = MyP.MyRes.StressPoints(MyN).PYpileRES(i).DX
            Next

            DX.SetFromRotatedGraph(DX.MyDetect.GRP, MyP.MyRes.StressPoints(MyN).X,
                                  MyP.MyRes.StressPoints(MyN).Z, MyG, SCLRESULT, Xo,
                                  Yo, Offset, 2, DXstop)
        End Sub
        ''' <summary>
        ''' Builds the allowable geotechnical capacity profile against depth; IsTension selects the
        ''' tension or the compression capacity array.
        ''' </summary>
        Public Sub SetFromGEOALL(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef MyXplot As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyGS As GraphSetting, ByRef IsTension As Boolean)
            If GEOALL Is Nothing Then GEOALL = New TrackGraph("Allowable geotechnical capacity")
            If GEOALL.MyDetect Is Nothing Then GEOALL.MyDetect = New DetectionPath(0, 0, 0, 0)
            ' Both buffers take their length from Zdepth, so FdepthTEN and FdepthCOMP need at
            ' least that many entries.
            Dim GE_DROP(MyP.MyRes.Zdepth.GetUpperBound(0)) As Double
            Dim GE_Z(MyP.MyRes.Zdepth.GetUpperBound(0)) As Double

            If IsTension Then
                For i = 0 To GE_DROP.GetUpperBound(0)
                    GE_DROP(i) = MyP.MyRes.FdepthTEN(i)
                    ' Converts each depth into a vertical coordinate measured down from MyP.Z;
                    ' with MyP.Z = 10 and a depth of 3 the point is plotted at 7.
                    GE_Z(i) = MyP.Z - MyP.MyRes.Zdepth(i)
                Next
            Else
                For i = 0 To GE_DROP.GetUpperBound(0)
                    GE_DROP(i) = MyP.MyRes.FdepthCOMP(i)
                    GE_Z(i) = MyP.Z - MyP.MyRes.Zdepth(i)
                Next
            End If



            ' Unlike the rotated graphs, this plots value against the converted vertical
            ' coordinate, with MyXplot as the horizontal position of the plot and the scales taken
            ' from MyG and MyGS.
            GEOALL.SetFromGraph(GE_DROP, 1, GE_Z, Xo, Yo, MyXplot, MyG, MyGS, MyG.ScaleX, MyG.ScaleY, MyGS.ScaleX)
        End Sub
        ''' <summary>
        ''' Same as SetFromGEOALL but fed from the ultimate capacity arrays FdepthTEN_ULT and
        ''' FdepthCOMP_ULT, and drawn into GEOULT.
        ''' </summary>
        Public Sub SetFromGEOULT(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef MyXplot As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyGS As GraphSetting, ByRef IsTension As Boolean)
            If GEOULT Is Nothing Then GEOALL = New TrackGraph("Ultimate geotechnical capacity")
            If GEOULT.MyDetect Is Nothing Then GEOALL.MyDetect = New DetectionPath(0, 0, 0, 0)
            Dim GE_DROP(MyP.MyRes.Zdepth.GetUpperBound(0)) As Double
            Dim GE_Z(MyP.MyRes.Zdepth.GetUpperBound(0)) As Double

            If IsTension Then
                For i = 0 To GE_DROP.GetUpperBound(0)
                    GE_DROP(i) = MyP.MyRes.FdepthTEN_ULT(i)
                    GE_Z(i) = MyP.Z - MyP.MyRes.Zdepth(i)
                Next
            Else
                For i = 0 To GE_DROP.GetUpperBound(0)
                    GE_DROP(i) = MyP.MyRes.FdepthCOMP_ULT(i)
                    GE_Z(i) = MyP.Z - MyP.MyRes.Zdepth(i)
                Next
            End If
            GEOULT.SetFromGraph(GE_DROP, 1, GE_Z, Xo, Yo, MyXplot, MyG, MyGS, MyG.ScaleX, MyG.ScaleY, MyGS.ScaleX)
        End Sub
        ''' <summary>
        ''' Builds the installation torque profile from TtorqueCalc against the torque depths
        ''' Ztorque, with each depth converted by MyP.Z minus depth.
        ''' </summary>
        Public Sub SetFromTorque(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef MyXplot As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyGS As GraphSetting)
            If Torque Is Nothing Then Torque = New TrackGraph("Installation torque")
            If Torque.MyDetect Is Nothing Then Torque.MyDetect = New DetectionPath(0, 0, 0, 0)
            ' TtorqueCalc is read with the bounds of Ztorque, so both arrays need the same usable
            ' length.
            Dim TD(MyP.MyRes.Ztorque.GetUpperBound(0)) As Double
            Dim TZ(MyP.MyRes.Ztorque.GetUpperBound(0)) As Double

            For i = 0 To TD.GetUpperBound(0)
                TD(i) = MyP.MyRes.TtorqueCalc(i)
                TZ(i) = MyP.Z - MyP.MyRes.Ztorque(i)
            Next
            Torque.SetFromGraph(TD, 1, TZ, Xo, Yo, MyXplot, MyG, MyGS, MyG.ScaleX, MyG.ScaleY, MyGS.ScaleX)
        End Sub
        ''' <summary>
        ''' Plots the axial load P from the PYresponse of stage MyN against the matching
        ''' displacements y.
        ''' </summary>
        Public Sub SetFromDY(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef MyXplot As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyGS As GraphSetting)
            If DY Is Nothing Then Torque = New TrackGraph("Settlement")
            If DY.MyDetect Is Nothing Then DY.MyDetect = New DetectionPath(0, 0, 0, 0)
            Dim TD(MyP.MyRes.PYresponse(MyN).P.GetUpperBound(0)) As Double
            Dim TZ(MyP.MyRes.PYresponse(MyN).P.GetUpperBound(0)) As Double

            For i = 0 To TD.GetUpperBound(0)
                TD(i) = MyP.MyRes.PYresponse(MyN).P(i)
                ' The displacement is stored negated; the DY label in DetectDrawValueTracker
                ' prints the negated TrackY value.
                TZ(i) = -MyP.MyRes.PYresponse(MyN).y(i)
            Next
            DY.SetFromGraph(TD, 1, TZ, Xo, Yo, MyXplot, MyG, MyGS, MyG.ScaleX, MyG.ScaleY, MyGS.ScaleX)
        End Sub

        ''' <summary>
        ''' Loads the shaft side shear of each stress point into tF_shaft as a rotated graph; both
        ''' value arrays are filled from the same tf_shaft entry.
        ''' </summary>
        Public Sub SetFromSideShear(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef SCLRESULT As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Double)
            If tF_shaft Is Nothing Then tF_shaft = New TrackGraph("Side shear")
            If tF_shaft.MyDetect Is Nothing Then tF_shaft.MyDetect = New DetectionPath(0, 0, 0, 0)
            Dim tF_shaft_V(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double
            Dim tF_shaft_H(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double

            For i = 0 To MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)
                tF_shaft_V(i) = MyP.MyRes.StressPoints(MyN).tf_shaft(i)
                tF_shaft_H(i) = MyP.MyRes.StressPoints(MyN).tf_shaft(i)
            Next


            tF_shaft.SetFromRotatedGraph(tF_shaft.MyDetect.GRP, MyP.MyRes.StressPoints(MyN).X,
                                  MyP.MyRes.StressPoints(MyN).Z, MyG, SCLRESULT, Xo,
                                  Yo, Offset, 2, tF_shaft_V, tF_shaft_H)
        End Sub
        ''' <summary>
        ''' Loads the wave load uWaveX of each stress point into the uWave track as a rotated graph.
        ''' </summary>
        Public Sub SetFromUwave(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef SCLRESULT As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Double)

            If uWave Is Nothing Then uWave = New TrackGraph("Wave load")

            If uWave.MyDetect Is Nothing Then uWave.MyDetect = New DetectionPath(0, 0, 0, 0)
            Dim uWaveX(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double
            For i = 0 To MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)
                uWaveX(i) = MyP.MyRes.StressPoints(MyN).uWaveX(i)
            Next
            uWave.SetFromRotatedGraph(uWave.MyDetect.GRP, MyP.MyRes.StressPoints(MyN).X,
                                   MyP.MyRes.StressPoints(MyN).Z, MyG, SCLRESULT, Xo,
                                   Yo, Offset, 2, uWaveX)
        End Sub
        ''' <summary>
        ''' Loads the flow load uFlowX into the SH track, so after this call the soil reaction track
        ''' shows flow load until SetFromHreaction runs again.
        ''' </summary>
        Public Sub SetFromUFlow(ByRef MyN As Integer, ByRef MyP As Pile, ByRef MyG As GraphSetting, ByRef SCLRESULT As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Offset As Double)

            If SH Is Nothing Then SH = New TrackGraph("Flow load")

            If SH.MyDetect Is Nothing Then SH.MyDetect = New DetectionPath(0, 0, 0, 0)
            Dim uFlowX(MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)) As Double
            For i = 0 To MyP.MyRes.StressPoints(MyN).Z.GetUpperBound(0)
                uFlowX(i) = MyP.MyRes.StressPoints(MyN).uFlowX(i)
            Next
            SH.SetFromRotatedGraph(SH.MyDetect.GRP, MyP.MyRes.StressPoints(MyN).X,
                                   MyP.MyRes.StressPoints(MyN).Z, MyG, SCLRESULT, Xo,
                                   Yo, Offset, 2, uFlowX)
        End Sub
        ''' <summary>
        ''' Highlights the detection area of each enabled curve under the mouse, each in its own
        ''' colour; several curves can light up on the same call because no check returns early.
        ''' </summary>
        Public Sub DetectAndDrawPaths(ByRef g As Graphics, ByRef MyDrawResults() As Boolean, ByRef MyX As Integer, ByRef MyY As Integer, ByRef DS As DesignSection)
            If MyDrawResults(ResultType.rHREAX) = True Then        'REACTION FORCE
                If SH.MyDetect.IsDetected(MyX, MyY) Then
                    SH.MyDetect.Draw(g, Color.LightYellow)
                End If
            End If

            If MyDrawResults(ResultType.rUWAVE) = True Then        'REACTION FORCE from WAVE LOADS
                If uWave.MyDetect.IsDetected(MyX, MyY) Then
                    uWave.MyDetect.Draw(g, Color.LightBlue)
                End If
            End If
            If MyDrawResults(ResultType.rMOMENT) = True Then        'MOMENT
                If M.MyDetect.IsDetected(MyX, MyY) Then
                    M.MyDetect.Draw(g, Color.LightGreen)
                End If
            End If
            If MyDrawResults(ResultType.rVERTicalSP) = True Then
                If V.MyDetect.IsDetected(MyX, MyY) Then
                    V.MyDetect.Draw(g, Color.LightSeaGreen)
                End If
            End If
            If MyDrawResults(ResultType.rDX) = True Then        'horizonal deformation
                If DX.MyDetect.IsDetected(MyX, MyY) Then
                    DX.MyDetect.Draw(g, Color.LightGray)
                End If
            End If
            If MyDrawResults(ResultType.rDY) = True Then        'vertical dEFORMATION
                If DY.MyDetect.IsDetected(MyX, MyY) Then
                    DY.MyDetect.Draw(g, Color.Orange)
                End If
            End If

            If MyDrawResults(ResultType.rGEOALL) = True Then        'ALLOWABLE GEOTECHNICAL FORCE
                If GEOALL.MyDetect.IsDetected(MyX, MyY) Then
                    GEOALL.MyDetect.Draw(g, Color.LightCyan)
                End If
                ' The ultimate capacity is only checked when the allowable capacity flag is also
                ' on, because this test sits inside that block.
                If MyDrawResults(ResultType.rGEOULT) = True Then        'ULTIMATE GEOTECHNICAL FORCE
                    If GEOULT.MyDetect.IsDetected(MyX, MyY) Then
                        GEOULT.MyDetect.Draw(g, Color.LightCyan)
                    End If
                End If

            End If
            If MyDrawResults(ResultType.rTORQUE) = True Then        'TORQUE
                ' The torque curve is only highlighted when the first pile support is helical; the
                ' value tracker below does not test this.
                If DS.PileSupports(0).IsHelical Then
                    If Torque.MyDetect.IsDetected(MyX, MyY) Then
                        Torque.MyDetect.Draw(g, Color.LightCyan)
                    End If
                End If
            End If
            If MyDrawResults(ResultType.RTfshaft) = True Then        'side at shaft only
                If tF_shaft.MyDetect.IsDetected(MyX, MyY) Then
                    tF_shaft.MyDetect.Draw(g, Color.Red)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Draws a cross-hair and a value label on each enabled curve under the mouse, at the point
        ''' index the track returns for the mouse position.
        ''' </summary>
        Public Sub DetectDrawValueTracker(ByRef g As Graphics, ByRef MyDrawResults() As Boolean, ByRef MyX As Integer, ByRef MyY As Integer, ByRef DS As DesignSection)
            Dim MyIndex As Integer

            ' Size in pixels of the cross-hair square, also used to place the label beside it.
            Dim CrossS As Integer = 10
            If MyDrawResults(ResultType.rHREAX) = True Then
                If SH.MyDetect.IsDetected(MyX, MyY) Then
                    ' The soil reaction, wave, moment, shear and both displacement curves look up
                    ' the point by both X and Y of the mouse.
                    MyIndex = SH.Return_IndexAtPixelXY(MyX, MyY, 2)
                    ' A negative index is skipped, so a hit on the detection area with no index
                    ' drawn no marker.
                    If MyIndex >= 0 Then
                        DrawCrossHair(g, SH.Xpixel(MyIndex), SH.Ypixel(MyIndex), CrossS, Pens.Black)
                        ' Each curve rounds with its own precision setting from GeneralInfo and
                        ' appends its own unit; the raw value is passed as well so the label side
                        ' follows its sign.
                        DrawAllignedVal(g, SH.Xpixel(MyIndex), SH.Ypixel(MyIndex), CrossS, Math.Round(SH.TrackVal(MyIndex), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitS, SH.TrackVal(MyIndex), MyFontSmall)

                    End If

                End If
            End If

            If MyDrawResults(ResultType.rUWAVE) = True Then        'REACTION FORCE from WAVE LOADS
                If uWave.MyDetect.IsDetected(MyX, MyY) Then
                    MyIndex = uWave.Return_IndexAtPixelXY(MyX, MyY, 2)
                    If MyIndex >= 0 Then
                        DrawCrossHair(g, uWave.Xpixel(MyIndex), uWave.Ypixel(MyIndex), CrossS, Pens.Black)
                        DrawAllignedVal(g, uWave.Xpixel(MyIndex), uWave.Ypixel(MyIndex), CrossS, Math.Round(uWave.TrackVal(MyIndex), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF, uWave.TrackVal(MyIndex), MyFontSmall)

                    End If

                End If
            End If
            If MyDrawResults(ResultType.rMOMENT) = True Then
                If M.MyDetect.IsDetected(MyX, MyY) Then
                    MyIndex = M.Return_IndexAtPixelXY(MyX, MyY, 2)
                    If MyIndex >= 0 Then
                        DrawCrossHair(g, M.Xpixel(MyIndex), M.Ypixel(MyIndex), CrossS, Pens.Black)
                        DrawAllignedVal(g, M.Xpixel(MyIndex), M.Ypixel(MyIndex), CrossS, Math.Round(M.TrackVal(MyIndex), Project3D.GeneralInfo.RoundM) & GeneralInfo.UnitM, M.TrackVal(MyIndex), MyFontSmall)

                    End If

                End If
            End If
            If MyDrawResults(ResultType.rVERTicalSP) = True Then
                If V.MyDetect.IsDetected(MyX, MyY) Then
                    MyIndex = V.Return_IndexAtPixelXY(MyX, MyY, 2)
                    If MyIndex >= 0 Then
                        DrawCrossHair(g, V.Xpixel(MyIndex), V.Ypixel(MyIndex), CrossS, Pens.Black)
                        DrawAllignedVal(g, V.Xpixel(MyIndex), V.Ypixel(MyIndex), CrossS, Math.Round(V.TrackVal(MyIndex), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF, V.TrackVal(MyIndex), MyFontSmall)

                    End If

                End If
            End If
            If MyDrawResults(ResultType.rDX) = True Then
                If DX.MyDetect.IsDetected(MyX, MyY) Then
                    MyIndex = DX.Return_IndexAtPixelXY(MyX, MyY, 2)
                    If MyIndex >= 0 Then
                        DrawCrossHair(g, DX.Xpixel(MyIndex), DX.Ypixel(MyIndex), CrossS, Pens.Black)
                        DrawAllignedVal(g, DX.Xpixel(MyIndex), DX.Ypixel(MyIndex), CrossS, Math.Round(DX.TrackVal(MyIndex), Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD, DX.TrackVal(MyIndex), MyFontSmall)

                    End If

                End If
            End If

            If MyDrawResults(ResultType.rDY) = True Then
                If DY.MyDetect.IsDetected(MyX, MyY) Then
                    MyIndex = DY.Return_IndexAtPixelXY(MyX, MyY, 2)
                    If MyIndex >= 0 Then
                        DrawCrossHair(g, DY.Xpixel(MyIndex), DY.Ypixel(MyIndex), CrossS, Pens.Black)
                        ' The label shows the load, an at-sign, then the displacement; with a
                        ' value of 12.4 and TrackY of -0.03 it reads as 12.4 then @0.03, each with
                        ' its unit.
                        DrawAllignedVal(g, DY.Xpixel(MyIndex), DY.Ypixel(MyIndex), CrossS, Math.Round(DY.TrackVal(MyIndex), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF & "@" & Math.Round(-DY.TrackY(MyIndex), Project3D.GeneralInfo.RoundDX) & GeneralInfo.UnitD, DY.TrackVal(MyIndex), MyFontSmall)

                    End If

                End If
            End If
            ' The capacity, torque and side shear curves look up the point by the mouse Y only, as
            ' these are depth profiles with one value per depth.
            If MyDrawResults(ResultType.rGEOALL) = True Then        'BY Y TRACKING
                If GEOALL.MyDetect.IsDetected(MyX, MyY) Then
                    MyIndex = GEOALL.Return_IndexAtPixelY(MyY)
                    If MyIndex >= 0 Then
                        DrawCrossHair(g, GEOALL.Xpixel(MyIndex), GEOALL.Ypixel(MyIndex), CrossS, Pens.Black)
                        DrawAllignedVal(g, GEOALL.Xpixel(MyIndex), GEOALL.Ypixel(MyIndex), CrossS, Math.Round(GEOALL.TrackVal(MyIndex), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF, GEOALL.TrackVal(MyIndex), MyFontSmall)

                    End If

                End If
                ' As in DetectAndDrawPaths, the ultimate capacity is only tracked when the
                ' allowable capacity flag is also on.
                If MyDrawResults(ResultType.rGEOULT) = True Then        'BY Y TRACKING
                    If GEOULT.MyDetect.IsDetected(MyX, MyY) Then
                        MyIndex = GEOULT.Return_IndexAtPixelY(MyY)
                        If MyIndex >= 0 Then
                            DrawCrossHair(g, GEOULT.Xpixel(MyIndex), GEOULT.Ypixel(MyIndex), CrossS, Pens.Black)
                            DrawAllignedVal(g, GEOULT.Xpixel(MyIndex), GEOULT.Ypixel(MyIndex), CrossS, Math.Round(GEOULT.TrackVal(MyIndex), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF, GEOULT.TrackVal(MyIndex), MyFontSmall)

                        End If


                    End If
                End If

            End If

            If MyDrawResults(ResultType.rTORQUE) = True Then        'BY Y TRACKING
                If Torque.MyDetect.IsDetected(MyX, MyY) Then
                    MyIndex = Torque.Return_IndexAtPixelY(MyY)
                    If MyIndex >= 0 Then
                        DrawCrossHair(g, Torque.Xpixel(MyIndex), Torque.Ypixel(MyIndex), CrossS, Pens.Black)
                        ' The torque value is rounded with the force precision but labelled with
                        ' the moment unit.
                        DrawAllignedVal(g, Torque.Xpixel(MyIndex), Torque.Ypixel(MyIndex), CrossS, Math.Round(Torque.TrackVal(MyIndex), Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitM, Torque.TrackVal(MyIndex), MyFontSmall)

                    End If

                End If
            End If
            If MyDrawResults(ResultType.RTfshaft) = True Then        'BY Y TRACKING
                If tF_shaft.MyDetect.IsDetected(MyX, MyY) Then
                    MyIndex = tF_shaft.Return_IndexAtPixelY(MyY)
                    If MyIndex >= 0 Then
                        DrawCrossHair(g, tF_shaft.Xpixel(MyIndex), tF_shaft.Ypixel(MyIndex), CrossS, Pens.Black)
                        ' Side shear is rounded to two more decimals than forces; with RoundF = 1
                        ' the value 0.01234 is shown as 0.012.
                        DrawAllignedVal(g, tF_shaft.Xpixel(MyIndex), tF_shaft.Ypixel(MyIndex), CrossS, Math.Round(tF_shaft.TrackVal(MyIndex), Project3D.GeneralInfo.RoundF + 2) & GeneralInfo.UnitS, tF_shaft.TrackVal(MyIndex), MyFontSmall)

                    End If

                End If
            End If
        End Sub


        ''' <summary>
        ''' Returns True at the first enabled curve under the mouse, checked in this order: soil
        ''' reaction, moment, shear, lateral displacement, settlement, allowable capacity, torque,
        ''' side shear. The hit curve gets IsSelected and InitStateDetect set to True; when nothing
        ''' is hit the function ends without Return and so gives False.
        ''' </summary>
        Public Function IsDetected(ByRef MyDrawResults() As Boolean, ByRef MyX As Integer, ByRef MyY As Integer, ByRef DS As DesignSection) As Boolean

            If MyDrawResults(ResultType.rHREAX) = True Then
                If SH.MyDetect.IsDetected(MyX, MyY) Then
                    SH.MyDetect.IsSelected = True
                    SH.InitStateDetect = True
                    Return True
                End If
            End If

            ' Only the moment track has its selection cleared before the checks; the other tracks
            ' keep their IsSelected value when they are not hit.
            M.MyDetect.IsSelected = False
            If MyDrawResults(ResultType.rMOMENT) = True Then
                If M.MyDetect.IsDetected(MyX, MyY) Then
                    M.MyDetect.IsSelected = True
                    M.InitStateDetect = True
                    Return True
                End If
            End If
            If MyDrawResults(ResultType.rVERTicalSP) = True Then
                If V.MyDetect.IsDetected(MyX, MyY) Then
                    V.MyDetect.IsSelected = True
                    V.InitStateDetect = True
                    Return True
                End If
            End If
            If MyDrawResults(ResultType.rDX) = True Then
                If DX.MyDetect.IsDetected(MyX, MyY) Then
                    DX.MyDetect.IsSelected = True
                    DX.InitStateDetect = True
                    Return True
                End If
            End If
            If MyDrawResults(ResultType.rDY) = True Then
                If DY.MyDetect.IsDetected(MyX, MyY) Then
                    DY.MyDetect.IsSelected = True
                    DY.InitStateDetect = True
                    Return True
                End If
            End If
            If MyDrawResults(ResultType.rGEOALL) = True Then
                If GEOALL.MyDetect.IsDetected(MyX, MyY) Then
                    GEOALL.MyDetect.IsSelected = True
                    GEOALL.InitStateDetect = True
                    Return True
                End If
            End If

            If MyDrawResults(ResultType.rTORQUE) = True Then
                If Torque.MyDetect.IsDetected(MyX, MyY) Then
                    Torque.MyDetect.IsSelected = True
                    Torque.InitStateDetect = True
                    Return True
                End If
            End If
            If MyDrawResults(ResultType.RTfshaft) = True Then
                If tF_shaft.MyDetect.IsDetected(MyX, MyY) Then
                    tF_shaft.MyDetect.IsSelected = True
                    tF_shaft.InitStateDetect = True
                    Return True
                End If
            End If

        End Function
        ''' <summary>
        ''' Returns True when any listed track has an IsSelected flag that differs from its
        ''' InitStateDetect flag, and False otherwise by the default return value; the array and
        ''' mouse arguments are not read.
        ''' </summary>
        Public Function ChangeIsDetected(ByRef MyDrawResults() As Boolean, ByRef MyX As Integer, ByRef MyY As Integer) As Boolean

            If M.MyDetect.IsSelected <> M.InitStateDetect Then
                Return True
            End If
            If DX.MyDetect.IsSelected <> DX.InitStateDetect Then
                Return True
            End If
            If DY.MyDetect.IsSelected <> DY.InitStateDetect Then
                Return True
            End If
            If V.MyDetect.IsSelected <> V.InitStateDetect Then
                Return True
            End If
            If P.MyDetect.IsSelected <> P.InitStateDetect Then
                Return True
            End If
            If GEOALL.MyDetect.IsSelected <> GEOALL.InitStateDetect Then
                Return True
            End If
            If Torque.MyDetect.IsSelected <> Torque.InitStateDetect Then
                Return True
            End If
            If tF_shaft.MyDetect.IsSelected <> tF_shaft.InitStateDetect Then
                Return True
            End If

        End Function

        ''' <summary>
        ''' Draws an X made of the two diagonals of an S by S square centred on Xo, Yo.
        ''' </summary>
        Private Sub DrawCrossHair(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef S As Integer, ByRef MyPEN As Pen)
            ' S / 2 is a floating division and CInt rounds half to even, so with Xo = 100 and S =
            ' 5 the corner lands at 98, not 97.
            Dim DrawX1 As Integer = CInt(Xo - S / 2)
            Dim DrawY1 As Integer = CInt(Yo - S / 2)
            Dim DrawX2 As Integer = CInt(Xo + S / 2)
            Dim DrawY2 As Integer = CInt(Yo + S / 2)
            g.DrawLine(MyPEN, DrawX1, DrawY1, DrawX2, DrawY2)
            g.DrawLine(MyPEN, DrawX1, DrawY2, DrawX2, DrawY1)

        End Sub
        ''' <summary>
        ''' Writes MyS beside the point, to the right for a positive MyVAL and to the left for a
        ''' negative one; a value of exactly zero draws no label.
        ''' </summary>
        Private Sub DrawAllignedVal(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef S As Integer, ByRef MyS As String, ByRef MyVAL As Double, ByRef MyFont As Font)
            Dim DrawX1 As Integer = CInt(Xo - S / 2)
            Dim DrawY1 As Integer = CInt(Yo - S / 2)
            Dim DrawX2 As Integer = CInt(Xo + S / 2)
            Dim DrawY2 As Integer = CInt(Yo + S / 2)
            If MyVAL > 0 Then
                ' With Xo = 100 and S = 10 the right edge of the square is 105, so the text starts
                ' at 108.
                DrawX2 = DrawX2 + 3
                g.DrawString(MyS, MyFont, Brushes.Black, DrawX2, DrawY1)
            End If

            If MyVAL < 0 Then
                ' The text width is measured first so the right end of the string stops 5 pixels
                ' left of the square; with a 40 pixel string and left edge 95 the text starts at
                ' 50.
                Dim W As Integer = CInt(g.MeasureString(MyS, MyFont).Width)
                DrawX1 = DrawX1 - W - 5
                g.DrawString(MyS, MyFont, Brushes.Black, DrawX1, DrawY1)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Entry point for the mouse tracking of stage MyN: exits unless the design section and that
    ''' stage are calculated and the first pile support is active in the stage.
    ''' </summary>
    Public Sub PileResultTracks_DetectDraw(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef MyX As Integer, ByRef MyY As Integer)


        If DS.IsCalculated = False Then Exit Sub
        If DS.Stages(MyN).IsCalculated = False Then Exit Sub
        If DS.PileSupports(0).IsActive(MyN) = False Then Exit Sub

        ' Highlights are painted first and the cross-hairs and labels after them, so the labels
        ' end up drawn over the highlighted areas.
        PileResultsTracking.DetectAndDrawPaths(g, DrawMyResults, MyX, MyY, DS)
        PileResultsTracking.DetectDrawValueTracker(g, DrawMyResults, MyX, MyY, DS)
    End Sub

End Module

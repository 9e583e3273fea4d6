Imports GeometryLibNet.Geometry2D
Imports GeometryLibNet.Geometry3D
Imports GeometryLibNet.Geometry4D
Partial Module MOD_SlopeActivePassive

    ''' <vdhs type="Critical Failure Search Surface Specifics">More detailed critical slip surface 
    ''' information.</vdhs>
    Partial Public Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface

        '4-9-2018

        Public Function ExamineSlidingSurfaceToExistingAutoPassive(ByRef MyN As Integer, ByRef tempFS1 As Double,
                                              ByRef CustomSL1 As ModBorings.SurfaceLine,
                                             ByRef xsl1 As Double, ByRef xsr1 As Double, ByRef DS As MOD_DesignSection.DesignSection,
                                          ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                 ByRef DR_Side As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil),
                                     ByRef SL As MOD_SlopeStabl.SlopeSearch,
                               ByRef Windex As Integer,
                           ByRef UserSoilCase1 As Integer,
                 ByRef UseCustomLineMode As Boolean,
       ByRef Xground() As Double,
       ByRef Zground() As Double,
     ByRef UseSlopeCodeB As Boolean,
     ByRef y3Dmin As Double,
                         ByRef y3Dmax As Double,
                   ByRef SLPt As MOD_SlopeStabl.SlopePoint, ByRef rc As Double,
                 ByRef PwedgeLT As MODgraphs.Dpoint,
                 ByRef PwedgeRT As MODgraphs.Dpoint,
                    ByRef AngleACT As Double,
                ByRef AnglePAS As Double,
                  ByRef NailsAreIntersectedB As Boolean,
                  ByRef RPTL As MODgraphs.Dpoint,
                  ByRef UseRPTL As Boolean,
                     ByRef ForceIsOnLeftB As Boolean,
               ByRef tempFX2 As Double,
                      ByRef RS_Side As Integer,
      ByRef OptUseEQK As Boolean,
               ByRef OptIncludeWaterOnSidesB As Boolean,
                ByRef OptIs3D As Boolean,
                        ByRef MyWidth3D As Double,
          ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean

            'Generate custom surface from same location (use this to get water level)
            Dim tempSL2A As New ModBorings.SurfaceLine
            Dim tempFS2 As Double

            '1. Generate the same surface and compute FS of this last surface.
            If GenerateReasonableTrialCustomSurfacePassiveWedge(MyN, DS, xsl1, xsr1, tempSL2A, SL.AUTO_nP, RS_Side, tempUserCode, MyB, MySoils, SL, False, P3) = True Then
                ' For example, an RC_Side of 0.3 passes 0.7 to the force calculation.
                Dim RCSD As Double = 1.0 - RC_Side 'adjust for final search stage
                ' The value returned here is a horizontal force, not a safety factor, even though
                ' it is stored in tempFS2.
                tempFS2 = CustomSurface_HorizontalForce(ForceIsOnLeftB, False, 0.0, MyN,
                                 DS, tempUserCode, MyB, MySoils, SL, SLPt, rc, Windex, UserSoilCase1,
                         Xground, Zground, UseCustomLineMode, tempSL2A, UseSlopeCodeB,
                                y3Dmin, y3Dmax, OptUseEQK, False,
                                  False, 0.0, 0.0, 0.0,
                OptIncludeWaterOnSidesB,
                True, OptIs3D, MyWidth3D, UseSVE3DLimit, SVE3Dmax, RCSD, IncludeNailsInRes, P3)

                ' tempFX2 gets the new value even when it does not beat tempFS1. If surface
                ' generation fails, tempFX2 is left untouched.
                tempFX2 = tempFS2

                '12-1-2019 update
                If tempFS2 < tempFS1 Then
                    'Copy.. (or just update the thrust value...)
                    tempSL2A.Copy(tempSL2A, CustomSL1)
                    ' A replacement happens only on a strictly lower value, so a tie keeps the
                    ' existing CustomSL1. If no replacement happens, the function returns its
                    ' default value, False.
                    Return True
                End If


            End If


        End Function

        ''' <summary>
        ''' Draws the critical surface slice
        ''' </summary>
        ''' <param name="g">graphics object</param>
        ''' <param name="MyG">Graphing Setting</param>
        ''' <param name="Xo">starting location</param>
        ''' <param name="Yo">starting location</param>
        ''' <remarks></remarks>
        Public Sub Draw(ByRef g As System.Drawing.Graphics,
                 ByRef MyG As MODgraphs.GraphSetting,
                    ByRef Xo As Integer,
                   ByRef Yo As Integer)

            ' MySurface must already be set, because it is called directly here.
            MySurface.Draw_SlipSurface(g, MySurface, MyG, Xo, Yo)

            'Draw Detector Path
            '(derived from MySurface)
            If MyDetect Is Nothing Then MyDetect = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
            ' The detection path is rebuilt from MySurface on every draw. Its earlier contents do
            ' not carry over from one draw to the next.
            MyDetect.GenerateFromSlopeSurfaceDirect(MySurface, 0, Xo, Yo, MyG, 0, MyDetect)


        End Sub

        ''' <summary>
        ''' Return quick description of the false surface.
        ''' </summary>
        ''' <param name="MyI">The project information (for units).</param>
        ''' <returns>String representation of the surface</returns>
        ''' <remarks></remarks>
        Public Function ReturnQuickDescription(ByRef MyI As MODprojectInfo.ProjectInformation) As String


            ' PTbase.Y is shown as the z coordinate. Math.Round with digits uses
            ' round-half-to-even, and CStr follows the current culture's decimal separator.
            ReturnQuickDescription = "Base (x,z) = " & CStr(Math.Round(PTbase.X, 3)) & ", " & CStr(Math.Round(PTbase.Y, 3))
            ' FX is shown only when ThrustIsCalculated is set. Otherwise the text says no calc,
            ' whatever value FX holds.
            If ThrustIsCalculated = True Then
                ReturnQuickDescription &= " Fx= " & CStr(Math.Round(FX, MyI.RoundF)) & MyI.UnitF
                ' A seismic thrust of exactly zero is left out of the text, so a computed zero
                ' looks the same as one that was never computed.
                If FX_EQ <> 0.0 Then
                    ReturnQuickDescription &= ", FX_eq.= " & CStr(Math.Round(FX_EQ, MyI.RoundF)) & MyI.UnitF
                End If

            Else
                ReturnQuickDescription &= " Fx = no calc."
            End If

        End Function

        ''' <summary>
        ''' Placeholder for sake of commpatibility
        ''' </summary>
        ''' <param name="MySL">The sliding surface</param>
        ''' <remarks></remarks>
        Public Overloads Sub CopySlicesToCriticalStageSurface(ByRef MySL As MOD_SlopeStabl.SlidingSurface)
        End Sub


        ''' <summary>
        ''' Generate a variety of surfaces which have random x values on the top surface.
        ''' </summary>
        ''' <param name="SL">Input slope.</param>
        ''' <param name="DS">Design section.</param>
        ''' <param name="MyN">The stage.</param>
        ''' <param name="RS_Side">Which side.</param>
        ''' <param name="tempUserCode">Input code.</param>
        ''' <param name="MyB">Input boring.</param>
        ''' <param name="MySoils">Input list of soils.</param>
        ''' <param name="P3">Project.</param>
        ''' <param name="NumVertices">The number of vertices.</param>
        ''' <param name="explorationSurfaces">List of exploratory surfaces.</param>
        ''' <param name="numSurfaces">The number of surfaces.</param>
        ''' <param name="xgr">x coordinates of free face (static array, length: n).</param>
        ''' <param name="ygr">y coordinates of free face (static array, length: n).</param>
        Public Sub GenerateExplorationSurfacesForForceAnalysis(ByRef SL As MOD_SlopeStabl.SlopeSearch, ByRef DS As MOD_DesignSection.DesignSection,
MyN As Integer, ByRef RS_Side As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep,
    ByVal NumVertices As Integer,
ByRef explorationSurfaces As List(Of ModBorings.SurfaceLine), ByVal numSurfaces As Integer,
ByRef xgr As Double(), ByRef ygr As Double())


            ' 1. Generate explor surfaces based ONLY on boundary from min to max
            '    of left and right... I use linear interpolation to get midXL/midXR.
            Try
                ' The caller's list is reused, and anything already in it is discarded.
                explorationSurfaces.Clear()

                ' The loop gets no extra trials at the bounds. The jitter and clamp below decide
                ' how close a trial comes to each end.
                For n As Integer = 0 To numSurfaces - 1
                    ' Each trial has its own Try, so a trial that throws is skipped and the loop
                    ' goes on. The list can therefore end up shorter than numSurfaces, or empty.
                    Try
                        'Minor adjustment to look at a variety of surfaces...
                        'if we wante to force trials at the min and max, then this should be adjusted
                        '(by adding the plus 1 and -2).
                        Dim midXL As Double
                        Dim midXR As Double
                        If RS_Side <= 0 Then
                            'Randomly from left to max...
                            Dim ratio As Double = CDbl(n) / CDbl(numSurfaces - 1)
                            midXL = SL.AUTO_XLmin + ratio * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                            ' On the left side only the left end varies. The right end is fixed at
                            ' AUTO_XRmax for every trial.
                            midXR = SL.AUTO_XRmax
                            ' Rnd() is in [0, 1), so the shift stays within about ±7.5% of the
                            ' left range. For example, a range of 10 moves the point by up to
                            ' ±0.75 before the clamp pulls it back inside.
                            Dim d As Double = (Rnd() - 0.5) * (SL.AUTO_XLmax - SL.AUTO_XLmin) * 0.15
                            midXL += d
                            ' The clamp assumes AUTO_XLmin <= AUTO_XLmax. If they are swapped,
                            ' every trial ends up at AUTO_XLmin.
                            midXL = Math.Max(SL.AUTO_XLmin, Math.Min(SL.AUTO_XLmax, midXL))
                        Else
                            'Randomly from right to max... 
                            Dim ratio As Double = CDbl(n) / CDbl(numSurfaces - 1)

                            ' On the right side only the right end varies. The left end is fixed
                            ' at AUTO_XLmax for every trial.
                            midXL = SL.AUTO_XLmax
                            midXR = SL.AUTO_XRmin + ratio * (SL.AUTO_XRmax - SL.AUTO_XRmin)
                            Dim d As Double = (Rnd() - 0.5) * (SL.AUTO_XRmax - SL.AUTO_XRmin) * 0.15
                            midXR += d
                            ' The clamp takes the smaller and larger of AUTO_XRmin and AUTO_XRmax,
                            ' so it holds whichever way round the right-side bounds are stored.
                            midXR = Math.Max(Math.Min(SL.AUTO_XRmin, SL.AUTO_XRmax), Math.Min(Math.Max(SL.AUTO_XRmin, SL.AUTO_XRmax), midXR))
                        End If


                        ' A new SurfaceLine is made for every trial, so the surfaces added to the
                        ' list never share an instance.
                        Dim tempSL2 As New ModBorings.SurfaceLine

                        ' Only surfaces the generator accepts are kept. A rejected trial leaves no
                        ' placeholder, so list positions do not line up with n.
                        If GenerateReasonableTrialCustomSurface(MyN, DS, midXL, midXR, tempSL2, NumVertices, RS_Side, tempUserCode, MyB, MySoils, SL, True, P3) = True Then
                            explorationSurfaces.Add(tempSL2)
                        End If
                    Catch ex As Exception

                    End Try
                Next

            Catch ex As Exception

            End Try


        End Sub
        ''' <summary>
        ''' Generate a variety of surfaces which have random x values on the top surface.
        ''' </summary>
        ''' <param name="SL">Input slope.</param>
        ''' <param name="DS">Design section.</param>
        ''' <param name="DR_Side">Which side.</param>
        ''' <param name="tempUserCode">Input code.</param>
        ''' <param name="MyB">Input boring.</param>
        ''' <param name="MySoils">Input list of soils.</param>
        ''' <param name="P3">Project.</param>
        ''' <param name="NumVertices">The number of vertices.</param>
        ''' <param name="explorationSurfaces">List of exploratory surfaces.</param>
        ''' <param name="numSurfaces">The number of surfaces.</param>
        ''' <param name="xgr">x coordinates of free face (static array, length: n).</param>
        ''' <param name="ygr">y coordinates of free face (static array, length: n).</param>
        Private Sub GenerateExplorationSurfacesForActiveForceAnalysis(ByRef SL As MOD_SlopeStabl.SlopeSearch,
                                                                      ByRef DS As MOD_DesignSection.DesignSection,
                        ByVal MyN As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                        ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil),
                        ByRef P3 As MOD_3D_Project.Project3D_Deep,
                        ByVal NumVertices As Integer, ByRef explorationSurfaces As List(Of ModBorings.SurfaceLine),
                        ByVal numSurfaces As Integer, ByRef xgr As Double(), ByRef ygr As Double())


            ' 1. Generate explor surfaces based ONLY on boundary from min to max 
            '    of left and right... I use linear interopolation to get midXL/midXR.
            Try
                explorationSurfaces.Clear()

                For n As Integer = 0 To numSurfaces - 1
                    Try
                        Dim midXL As Double
                        Dim midXR As Double
                        If DR_Side <= 0 Then
                            'Active drive for left (shallow) side
                            Dim ratio As Double = CDbl(n) / CDbl(numSurfaces - 1)

                            midXL = SL.AUTO_XLmin + ratio * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                            midXR = SL.AUTO_XRmax
                            Dim d As Double = (Rnd() - 0.5) * (SL.AUTO_XLmax - SL.AUTO_XLmin) * 0.15
                            midXL += d
                            midXL = Math.Max(SL.AUTO_XLmin, Math.Min(SL.AUTO_XLmax, midXL))
                        Else
                            ' The mirror of the left-side case: the right end steps across its
                            ' range while the left end stays at AUTO_XLmax.
                            Dim ratio As Double = CDbl(n) / CDbl(numSurfaces - 1)

                            midXL = SL.AUTO_XLmax
                            midXR = SL.AUTO_XRmin + ratio * (SL.AUTO_XRmax - SL.AUTO_XRmin)
                            Dim d As Double = (Rnd() - 0.5) * (SL.AUTO_XRmax - SL.AUTO_XRmin) * 0.15
                            midXR += d
                            midXR = Math.Max(Math.Min(SL.AUTO_XRmin, SL.AUTO_XRmax), Math.Min(Math.Max(SL.AUTO_XRmin, SL.AUTO_XRmax), midXR))
                        End If


                        Dim tempSL2 As New ModBorings.SurfaceLine
                        ' The active-side exploration surfaces are built with the passive-wedge
                        ' generator, as are the composite trials below.
                        If GenerateReasonableTrialCustomSurfacePassiveWedge(MyN, DS, midXL, midXR, tempSL2, NumVertices,
                                                                            DR_Side, tempUserCode, MyB, MySoils, SL, True, P3) = True Then
                            explorationSurfaces.Add(tempSL2)
                        End If
                    Catch ex As Exception

                    End Try
                Next

            Catch ex As Exception

            End Try

            ' This block has its own Try, so a failure in the first pass does not stop the
            ' composite trials from being added.
            Try
                'Also include at least 1/6 composite failure surfaces (active)
                'Since the main prime surface was added, we could have up to n+ 1 here..
                'Or possibly as much as 1/3 of the samples.

                Dim numSurfacesB As Integer = CInt(Math.Max(numSurfaces / 6, 2))

                ' These composite trials are appended after the wedge trials. Up to numSurfaces +
                ' numSurfacesB surfaces can be returned, for example 12 + 2 = 14.
                For n As Integer = 0 To numSurfacesB - 1
                    Try
                        Dim midXL As Double
                        Dim midXR As Double
                        If DR_Side <= 0 Then
                            'Active drive for left (shallow) side
                            Dim ratio As Double = CDbl(n) / CDbl(numSurfacesB - 1)

                            midXL = SL.AUTO_XLmin + ratio * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                            midXR = SL.AUTO_XRmax
                            Dim d As Double = (Rnd() - 0.5) * (SL.AUTO_XLmax - SL.AUTO_XLmin) * 0.15
                            midXL += d
                            midXL = Math.Max(SL.AUTO_XLmin, Math.Min(SL.AUTO_XLmax, midXL))
                        Else
                            Dim ratio As Double = CDbl(n) / CDbl(numSurfacesB - 1)

                            midXL = SL.AUTO_XLmax
                            midXR = SL.AUTO_XRmin + ratio * (SL.AUTO_XRmax - SL.AUTO_XRmin)
                            Dim d As Double = (Rnd() - 0.5) * (SL.AUTO_XRmax - SL.AUTO_XRmin) * 0.15
                            midXR += d
                            midXR = Math.Max(Math.Min(SL.AUTO_XRmin, SL.AUTO_XRmax), Math.Min(Math.Max(SL.AUTO_XRmin, SL.AUTO_XRmax), midXR))
                        End If


                        Dim tempSL2 As New ModBorings.SurfaceLine
                        If GenerateReasonableTrialCompositeSurface(MyN, DS, midXL, midXR, tempSL2, NumVertices, DR_Side, tempUserCode,
                                                    MyB, MySoils, SL, True, P3, 0.7) = True Then
                            explorationSurfaces.Add(tempSL2)
                        End If
                    Catch ex As Exception

                    End Try
                Next

            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Get appropriate parameters based on speed mode.
        ''' </summary>
        Private Sub GetSAParameters(ByRef MaxIterations As Integer, ByRef ControlParameter_c As Double,
            ByRef StatesPerTemperature As Integer, ByRef NumExplorationSurfaces As Integer,
            ByRef LMC_MaxIterations As Integer, ByRef UseLMC As Boolean,
            ByRef SL As MOD_SlopeStabl.SlopeSearch)

            ' The control parameter gets smaller as the modes get more thorough: 20, 15, 12, 8.
            ' The state and iteration counts grow.
            Select Case SASpeedMode
                Case 1  ' Fast
                    ' The floor of 80 applies when AUTO_MaxIter is small. For example,
                    ' AUTO_MaxIter 200 gives 160, and 50 gives 80.
                    MaxIterations = CInt(Math.Max(80, SL.AUTO_MaxIter * 0.8))
                    ControlParameter_c = 20.0
                    StatesPerTemperature = Math.Max(25, SL.AUTO_nP * 2)
                    NumExplorationSurfaces = 6
                    LMC_MaxIterations = CInt(Math.Max(100, SL.nIter * 0.5))
                    ' Fast is the only mode that turns LMC off.
                    UseLMC = False

                Case 2  ' Thorough (Default)
                    MaxIterations = Math.Max(150, SL.AUTO_MaxIter)
                    ControlParameter_c = 15.0
                    StatesPerTemperature = Math.Max(40, SL.AUTO_nP * 6)
                    NumExplorationSurfaces = 12
                    LMC_MaxIterations = Math.Max(300, SL.nIter)
                    UseLMC = True

                Case 3  ' Very Thorough
                    MaxIterations = CInt(Math.Max(250, SL.AUTO_MaxIter * 1.5))
                    ControlParameter_c = 12.0
                    StatesPerTemperature = Math.Max(60, SL.AUTO_nP * 8)
                    NumExplorationSurfaces = 16
                    LMC_MaxIterations = CInt(Math.Max(500, SL.nIter * 1.5))
                    UseLMC = True

                Case 4  ' Exhaustive
                    MaxIterations = CInt(Math.Max(400, SL.AUTO_MaxIter * 2.5))
                    ControlParameter_c = 8.0
                    ' For example, AUTO_nP 10 gives max(100, 120) = 120 states per temperature.
                    StatesPerTemperature = Math.Max(100, SL.AUTO_nP * 12)
                    NumExplorationSurfaces = 24
                    LMC_MaxIterations = CInt(Math.Max(800, SL.nIter * 2.0))
                    UseLMC = True

                ' Any unrecognised mode, including 0, gets exactly the Thorough settings, so keep
                ' this branch in step with Case 2.
                Case Else  ' Default (use thorough)
                    MaxIterations = Math.Max(150, SL.AUTO_MaxIter)
                    ControlParameter_c = 15.0
                    StatesPerTemperature = Math.Max(40, SL.AUTO_nP * 6)
                    NumExplorationSurfaces = 12
                    LMC_MaxIterations = Math.Max(300, SL.nIter)
                    UseLMC = True
            End Select

        End Sub

        ' ==================================================================
        ' ALGORITHM SELECTOR
        ' Call the appropriate search algorithm based on SearchAlgorithm
        ' ==================================================================
        Public Sub AnalyzeActiveSurfaceAutoIterationWithAlgorithmSelection(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
    ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef SF As MOD_SlopeStabl.SlidingSurface,
    ByRef TXT_Up As System.Windows.Forms.TextBox, ByRef MyFRM As FormMainNew,
    ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean,
    ByVal OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
    ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)


            ' Only the values 0, 1 and 2 start a search. Any other SearchAlgorithm value returns
            ' without analysing a surface.
            Select Case SearchAlgorithm
                Case 0  ' Adaptive Hybrid (original)
                    Call AnalyzeActiveSurfaceAutoIteration(MyN, DS, MyB, MySoils, SF, TXT_Up, MyFRM, OptAllowTensionCrack,
                                                                  OptRefreshForm, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)

                Case 1  ' Simulated Annealing
                    Call AnalyzeActiveSurfaceSimulatedAnnealing(MyN, DS, MyB, MySoils, SF, TXT_Up, MyFRM, OptAllowTensionCrack,
                                                                 OptRefreshForm, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)

                Case 2  ' Particle Swarm Optimization
                    ' This message goes to the text box before the search runs, so it appears even
                    ' if the search later throws.
                    Dim myStringActiveFBsa As String = "Stage " & CStr(MyN) & ": PSO for active force search not yet implemented. Using SA instead." & vbCrLf
                    Call Update_TXTbox(TXT_Up, myStringActiveFBsa)
                    Call AnalyzeActiveSurfacePSO(MyN, DS, MyB, MySoils, SF, TXT_Up, MyFRM, OptAllowTensionCrack,
                                                      OptRefreshForm, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)


            End Select

        End Sub

        ' ==================================================================
        ' ALGORITHM SELECTOR
        ' Call the appropriate search algorithm based on SearchAlgorithm
        ' ==================================================================

        Public Sub AnalyzePassiveSurfaceAutoIterationWithAlgorithmSelection(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
    ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef SF As MOD_SlopeStabl.SlidingSurface,
    ByRef TXT_Up As System.Windows.Forms.TextBox, ByRef MyFRM As FormMainNew,
    ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef RS_Side As Integer,
    ByRef OptUseEQK As Boolean, ByVal OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
    ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)


            ' Only the values 0, 1 and 2 start a search. Any other SearchAlgorithm value returns
            ' without analysing a surface.
            Select Case SearchAlgorithm
                Case 0  ' Adaptive Hybrid (original)
                    ' The hybrid passive routine takes neither MyScratch nor OptRecordScratch, so
                    ' scratch recording only reaches the SA and PSO paths.
                    Call AnalyzePassiveSurfaceAutoIteration(MyN, DS, MyB, MySoils, SF, TXT_Up, MyFRM, OptAllowTensionCrack,
                                     OptRefreshForm, RS_Side, OptUseEQK, OptUseCustomSurface, P3, Windex)

                Case 1  ' Simulated Annealing
                    Call AnalyzePassiveSurfaceSimulatedAnnealing(MyN, DS, MyB, MySoils, SF, TXT_Up, MyFRM, OptAllowTensionCrack,
                                 OptRefreshForm, RS_Side, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)

                Case 2  ' Particle Swarm Optimization
                    Dim myStringPassFBsa As String = "Stage " & CStr(MyN) & ": PSO for passive force search not yet implemented. Using SA instead." & vbCrLf
                    Call Update_TXTbox(TXT_Up, myStringPassFBsa)
                    Call AnalyzePassiveSurfacePSO(MyN, DS, MyB, MySoils, SF, TXT_Up, MyFRM, OptAllowTensionCrack,
                                 OptRefreshForm, RS_Side, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)
            End Select

        End Sub

    End Class

End Module

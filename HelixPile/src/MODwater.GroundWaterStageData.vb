Imports System.Math
Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress

Partial Module MODwater
    
    Public Sub Calc_SZ3D_DueVehicleSurcharge(ByRef MyN1 As Integer, ByRef MyW As MOD_WallResults.WallInstance, ByRef GP(,) As MODwater.GroundWaterPoint, ByRef U As MOD_PointLoads.Vehicle, ByRef ST As MOD_StageClass.Stage, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef P3 As Project3D_Deep)
        ' Stage indexes past the last vehicle entry use the last entry. Example: IsActive bounds
        ' 0..3 and MyN1 = 5 give MyN = 3.
        Dim MyN As Integer = Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(MyN) Then
            Dim TW0 As Double = P3.WallSections(MyW.MyWallIndex).GetPileOffsetBasedOnWallType()
            Dim n1 As Integer = GP.GetUpperBound(0)
            Dim n2 As Integer = GP.GetUpperBound(1)
            Dim X As Double, Y As Double
            Dim DY0 As Double = 0.35 'soil depth of distributed load
            Dim FOureachPoint() As Double = New Double(n1) {}
            Dim YL As Double

            
            Dim TempFactor_permanent As Double = 1 'applied load cases, sf = 1
            Dim VehiclePointLoad As PointLoad = New PointLoad(MyN, "Temp")
            ' This code factor is passed to every point-load call below.
            TempFactor_permanent = tempUserCode.S(0).F_LV 'e.g. Swedish code = 1.1

            Dim I As Integer
            Dim J As Integer

            For I = 0 To n1
                For J = 0 To n2
                    X = GP(I, J).X
                    Y = GP(I, J).Y
                    ' The lower of the ground surface and the vehicle level U.Z(MyN).
                    YL = Min(Y_Surface(MyN, X, ST, MyW, P3, False), U.Z(MyN))
                    If Y <= YL Then
                        ' Stored as a Double and converted back with CInt below. If no point in
                        ' the column is at or below YL, it stays 0.
                        FOureachPoint(I) = J
                        Exit For
                    End If
                Next

                Dim n01 As Integer
                Dim SL01() As Double
                Dim SLJ1() As Double
                Dim SLQ1() As Double
                Dim SLY1() As Double
                Dim SLDY0 As Double()
                Dim JJ As Integer
                Dim k As Integer

                ' Loads are only added when the vehicle and the tested grid point lie on the same
                ' side of the wall: both at or left of MyW.X, or both at or right of the far face
                ' MyW.X + W() + TW0.
                If (U.X(MyN) <= MyW.X And GP(I, 0).X <= MyW.X) OrElse (U.X(MyN) >= MyW.X + (MyW.W() + TW0) And GP(I, 0).X >= MyW.X + (MyW.W() + TW0)) Then

                    ' Points from the first one at or below the surface down to index n2. Example:
                    ' n2 = 20 and FOureachPoint(I) = 5 give n01 = 15, so 16 points with JJ = 5 to
                    ' 20.
                    n01 = CInt(n2 - FOureachPoint(I))
                    If n01 >= 0 Then
                        ' ReDim creates zeroed arrays, so each column starts with no vehicle
                        ' stress.
                        ReDim SL01(n01), SLJ1(n01), SLQ1(n01), SLY1(n01), SLDY0(n01)

                        For k = 0 To n01
                            JJ = CInt(k + FOureachPoint(I))
                            SLJ1(k) = GP(I, JJ).X
                            SLY1(k) = GP(I, JJ).Y
                            SLQ1(k) = MyW.Y
                            SLDY0(k) = DY0
                        Next
                        'Calc Point loads X2 - X1          

                        For k = 0 To U.AxleOffset.GetUpperBound(0)
                            '1st axle load
                            VehiclePointLoad.X = U.xA(k, 0, MyN)
                            VehiclePointLoad.Y = U.yA(k, 0, MyN)
                            VehiclePointLoad.Z(MyN) = U.zA(k, 0, MyN)
                            ' Each of the two point loads carries half of AxleLoad. Example: an
                            ' axle load of 100 gives two loads of 50.
                            VehiclePointLoad.Pz(MyN) = U.AxleLoad(MyN) * 0.5 '(incl. DLA)
                            ' The same PointLoad object is reused, so IsActive set here also holds
                            ' for the second load.
                            VehiclePointLoad.IsActive(MyN) = True
                            CALC_PointLoadQz(MyN, SL01, SLJ1, SLQ1, SLY1, SLDY0, VehiclePointLoad, TempFactor_permanent)

                            '2nd axle load
                            VehiclePointLoad.X = U.xA(k, 1, MyN)
                            VehiclePointLoad.Y = U.yA(k, 1, MyN)
                            VehiclePointLoad.Z(MyN) = U.zA(k, 1, MyN)
                            VehiclePointLoad.Pz(MyN) = U.AxleLoad(MyN) * 0.5 '(incl. DLA)
                            CALC_PointLoadQz(MyN, SL01, SLJ1, SLQ1, SLY1, SLDY0, VehiclePointLoad, TempFactor_permanent)

                        Next

                        For k = 0 To n01
                            JJ = CInt(k + FOureachPoint(I))

                            GP(I, JJ).qZ += SL01(k)
                            GP(I, JJ).SVT += SL01(k)
                            GP(I, JJ).SVE += SL01(k)
                            ' qZtemp is what Calculate_GWT_FShyd adds to SVT as stabilising load
                            ' in the uplift factor.
                            GP(I, JJ).qZtemp += SL01(k)
                        Next

                    End If
                End If


            Next

        End If
    End Sub

    Public Sub Calculate_GWT_FShyd(ByRef GP(,) As GroundWaterPoint, ByVal MyN As Integer, ByRef DS As DesignSection, ByRef MyU As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef P3 As Project3D_Deep _
                                   )

        Dim I As Integer
        Dim J As Integer
        Dim n As Integer = GP.GetUpperBound(0)
        Dim n2 As Integer = GP.GetUpperBound(1)
        Dim X As Double, Y As Double, YWT As Double, PWT As Double
        Dim TempFactor_ByCode As Double = 1
        Dim TempFactor_permanent As Double = 1
        TempFactor_ByCode = tempUserCode.S(0).F_HYDgSTAB
        TempFactor_permanent = tempUserCode.S(0).F_HYDgDST
        Dim et As Double
        Dim gw As Double = DS.Staging(0).Water.g
        ' Unit weight of water from stage 0, scaled by the project unit factor ConvG.
        gw *= DS.ProjectInfo.ConvG
        Dim customstatus As Integer
        For I = 0 To n
            For J = 0 To n2
                X = GP(I, J).X
                Y = GP(I, J).Y
                Try
                    ' If Y_SurfaceGeneral throws, et keeps its value from the previous point, or 0
                    ' on the first point.
                    et = Y_SurfaceGeneral(MyN, X, DS, P3)
                Catch ex As Exception

                End Try

                YWT = Water_EL(MyN, X, DS, customstatus, DS.Staging(0).S(MyN))
                Try
                    If YWT > et Then
                        ' Example: water table 2.0 m above the surface with gw = 10 gives PWT =
                        ' 20.
                        PWT = (YWT - et) * gw
                    Else
                        PWT = 0 'when the GWT is behind the soil profile surface, u=0
                    End If
                Catch ex As Exception
                    PWT = 0
                End Try
                If GP(I, J).u > 0 Then
                    ' If the division throws, FShyd keeps this value of 1.
                    GP(I, J).FShyd = 1
                    Try
                        If Not GP(I, J).DefinedHead Then
                            ' When u equals PWT the denominator would be zero, so a fixed 2.0 is
                            ' used instead.
                            If (GP(I, J).u - PWT) <> 0 Then
                                ' Uplift factor = F_HYDgSTAB * (SVT - PWT + qZtemp) / (F_HYDgDST *
                                ' (u - PWT)), where PWT is the water pressure standing above the
                                ' surface. Example: SVT 100, PWT 20, qZtemp 10, u 60, factors 0.9
                                ' and 1.1 give 0.9 * 90 / (1.1 * 40) = 1.84.
                                GP(I, J).FShyd = TempFactor_ByCode * (GP(I, J).SVT - PWT + GP(I, J).qZtemp) / (TempFactor_permanent * (GP(I, J).u - PWT))
                            Else
                                GP(I, J).FShyd = 2.0
                            End If
                        Else
                            GP(I, J).FShyd = 2.0
                        End If

                    Catch ex As Exception

                    End Try

                Else
                    GP(I, J).FShyd = -100.0
                End If


            Next
        Next

        ' 10000 is a sentinel; if no active point below the water table has u > 0, it survives and
        ' the stage results are left unchanged.
        Dim FS0 As Double = 10000.0
        For I = 0 To n
            For J = 0 To n2
                If GP(I, J).IsAboveGWT = False And GP(I, J).IsActive AndAlso GP(I, J).u > 0 Then
                    FS0 = Min(GP(I, J).FShyd, FS0)
                End If
            Next
        Next
        If FS0 <> 10000.0 Then
            ' Every Staging entry from 0 to GetNumberOfWalls() gets the same minimum for stage
            ' MyN.
            For W As Integer = 0 To DS.GetNumberOfWalls()
                DS.Staging(W).S(MyN).FShyd = FS0
                DS.Staging(W).S(MyN).FShydIsCalculated = True
            Next
        End If

    End Sub

    Public Class GroundWaterStageData
        Public Z As Double
        Public [Type] As Integer
        Public Zexc As Double
        Public Dexc As Double
        Public Mode As Integer = 1
        Public Const Mode_Hydrostatic As Integer = 1
        Public Const Mode_User As Integer = 4
        Public UseLining As Boolean
        Public UpdatePressures As Boolean
        Public CustomSurface As New SurfaceLine(" ")
        Public UseCustomSurface As Boolean
        Public ConstantHead As Boolean
        Public UsePorePressureLines As Boolean
        Public IsTidal As Boolean
        Public WavesAreFloodLoads As Boolean = False ' = True only if Ground water table is are > than GWT_Z
        Public WaterFlowAreFloodLoads As Boolean = True
        Public FlowBoundaryLeft As Integer = 0 ' 0=Auto, 1=Closed (zero flow), 2=Open (constant head)
        Public FlowBoundaryBottom As Integer = 0 ' 0=Auto, 1=Closed (zero flow), 2=Open (constant head)
        Public FlowBoundaryRight As Integer = 0 ' 0=Auto, 1=Closed (zero flow), 2=Open (constant head)
        Public Const FlowBoundary_AUTO As Integer = 0
        Public Const FlowBoundary_CLOSED As Integer = 1
        Public Const FlowBoundary_OPEN As Integer = 2
        ' =========================================================================
        ' TRANSIENT ANALYSIS PARAMETERS
        ' =========================================================================
        Public TransientDuration As Double = 1.0        ' Total simulation time (days)
        Public InitialTimeStep As Double = 0.1          ' Initial time step (days)
        Public MaxTimeStep As Double = 1.0              ' Maximum time step (days)
        Public MinTimeStep As Double = 0.001            ' Minimum time step (days)
        Public UseAdaptiveTimeStep As Boolean = True    ' Adapt time step based on convergence
        Public SaveIntermediateSteps As Boolean = False ' Save results at each time step
        Public TransientInitializeMode As Integer = 0   ' 0=Steady-state, 1=Hydrostatic, 2=User
        Public MaxIterationsPerTimeStep As Integer = 20 ' Max iterations per time step
        Public ConvergenceTolerance As Double = 0.01    ' Convergence tolerance (m)
        Public SolverType As Integer = 0                ' 0=Successive Over-Relaxation, 1=Conjugate Gradient
        Public DefaultSpecificStorage As Double = 0.0001 ' Ss for all layers (1/m)
        Public DefaultPorosity As Double = 0.3           ' Default porosity for layers
        ' =========================================================================
        ' TRANSIENT RESULTS
        ' =========================================================================
        Public TransientSurfaceIsCalculated As Boolean = False
        Public TransientSurface As New SurfaceLine(" ")

        ''' <summary>
        ''' Type, ConstantHead, flow boundaries and transient settings are not copied.
        ''' </summary>
        Public Sub CopyTo(ByRef W As GroundWaterStageData, Optional OptCopyMethods As Boolean = True, Optional OptCopyCustomSurface As Boolean = True)
            W.Z = Z
            W.Zexc = Zexc
            W.Dexc = Dexc
            If OptCopyMethods Then
                CopyMethods(W)
            End If
            If OptCopyCustomSurface AndAlso CustomSurface IsNot Nothing Then
                CustomSurface.Copy(CustomSurface, W.CustomSurface)
            End If
        End Sub

        ''' <summary>
        ''' ConstantHead is not part of the copied method flags.
        ''' </summary>
        Public Sub CopyMethods(ByRef W As GroundWaterStageData)
            W.Mode = Mode
            W.UseLining = UseLining
            W.UpdatePressures = UpdatePressures
            W.UseCustomSurface = UseCustomSurface
            W.UsePorePressureLines = UsePorePressureLines
            W.IsTidal = IsTidal
            W.WavesAreFloodLoads = WavesAreFloodLoads
            W.WaterFlowAreFloodLoads = WaterFlowAreFloodLoads
        End Sub

        ''' <summary>
        ''' Flow boundary and transient settings are not written, so they are not kept in the
        ''' project file.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' CStr here and CDbl in ReadFromXML follow the current culture, so the decimal
            ' separator must match between saving and loading.
            w.WriteElementString("Z", CStr(Z))
            w.WriteElementString("Type", CStr([Type]))
            w.WriteElementString("Zexc", CStr(Zexc))
            w.WriteElementString("Dexc", CStr(Dexc))
            w.WriteElementString("Mode", CStr(Mode))
            w.WriteElementString("UseLining", CStr(UseLining))
            w.WriteElementString("UpdatePressures", CStr(UpdatePressures))
            If CustomSurface IsNot Nothing Then
                CustomSurface.WriteToXML(w, "user", "CustomSurface")
            End If
            w.WriteElementString("UseCustomSurface", CStr(UseCustomSurface))
            w.WriteElementString("ConstantHead", CStr(ConstantHead))
            w.WriteElementString("UsePorePressureLines", CStr(UsePorePressureLines))
            w.WriteElementString("IsTidal", CStr(IsTidal))
            w.WriteElementString("WavesAreFloodLoads", CStr(WavesAreFloodLoads))
            w.WriteElementString("WaterFlowAreFloodLoads", CStr(WaterFlowAreFloodLoads))
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Unknown element names are ignored, and elements missing from the file leave the current
        ''' field values in place.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wl As System.Xml.XmlNodeList)
            For Each wn As System.Xml.XmlNode In wl
                Select Case wn.LocalName
                    Case "Z"
                        Z = CDbl(wn.InnerText)
                    Case "Type"
                        [Type] = CInt(wn.InnerText)
                    Case "Zexc"
                        Zexc = CDbl(wn.InnerText)
                    Case "Dexc"
                        Dexc = CDbl(wn.InnerText)
                    Case "Mode"
                        Mode = CInt(wn.InnerText)
                    Case "UseLining"
                        UseLining = CBool(wn.InnerText)
                    Case "UpdatePressures"
                        UpdatePressures = CBool(wn.InnerText)
                    Case "CustomSurface"
                        CustomSurface.ReadFromXML(wn)
                    Case "UseCustomSurface"
                        UseCustomSurface = CBool(wn.InnerText)
                    Case "ConstantHead"
                        ConstantHead = CBool(wn.InnerText)
                    Case "UsePorePressureLines"
                        UsePorePressureLines = CBool(wn.InnerText)
                    Case "IsTidal"
                        IsTidal = CBool(wn.InnerText)
                    Case "WavesAreFloodLoads"
                        WavesAreFloodLoads = CBool(wn.InnerText)
                    Case "WaterFlowAreFloodLoads"
                        WaterFlowAreFloodLoads = CBool(wn.InnerText)
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Any Mode other than 4 is reported as hydrostatic.
        ''' </summary>
        Public Function ReturnModeDescription() As String
            If Mode = 4 Then
                Return "User defined water pressures"
            Else
                Return "Hydrostatic"
            End If
        End Function
    End Class

    Public Class FlowRegion
        Public StartBoundary As List(Of WaterHeadPoint2D)
        Public XStart As Integer
        Public XEnd As Integer
        Public FlowDirection As Integer  ' 1=Left-to-Right, 2=Right-to-Left, 0=Both, 3=No flow
        Public TotalFlow As Double
        Public Width As Double
    End Class

    Public Class WaterHeadPoint2D
        Public X As Integer
        Public Y As Integer
        Public Head As Double
        Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal head As Double)
            Me.X = x
            Me.Y = y
            Me.Head = head
        End Sub
    End Class

    Public Structure GroundWater
        Public X As Double
        Public Y As Double
        Public g As Double
        Public Vary As Boolean

        'Detection Paths (Additions)
        Public DetectPathL As DetectionPath
        Public DetectPathR As DetectionPath
        Public OptionDewaterOnBothSides As Boolean
        Public AllowFlowThroughWall As Boolean

    End Structure


    ''' <summary>
    ''' As a Structure, a point is copied on assignment. The routines above write through GP(I, J)
    ''' so that changes land in the array. The arrays I, J and Fr are shared by copies, not
    ''' duplicated.
    ''' </summary>
    Public Structure GroundWaterPoint
        ' Basic geometry and soil properties
        Public X As Double          ' X-coordinate of the grid point
        Public Y As Double          ' Y-coordinate of the grid point
        Public SoilType As Integer  ' Soil type at this grid point
        Public kx As Double         ' Permeability in the X-direction
        Public ky As Double         ' Permeability in the Y-direction
        ' Steady State Variables
        Public u As Double          ' Pore water pressure in kPa (equivalent to m water unit weight = 10kPa)
        Public H As Double          ' Hydraulic (piezometric) head in meters ** DEPRECATED [SEE h_new]
        Public Ho As Double         ' Elevation head
        Public Hp As Double         ' Pressure head

        ' Transient Flow Variables
        Public IsActive As Boolean  ' Is this grid point active in the model?
        Public ClosedFlow As Boolean  ' Boundary condition type for the grid point
        Public DefinedHead As Boolean ' Indicates whether the hydraulic head at this point is defined by the user
        Public FreeToMove As Boolean
        Public IsActive_prev As Boolean  ' Is this grid point active in the model?
        Public DefinedHead_prev As Boolean ' DefinedHead saved with IsActive_prev, restored on a failed step
        Public H_prev As Double          ' Hydraulic (piezometric) head in meters ** DEPRECATED [SEE h_prev]
        Public H_new As Double          ' Hydraulic (piezometric) head in meters ** DEPRECATED [SEE h_new]
        Public dHdt As Double       ' Rate of change of hydraulic head with respect to time (m/s)
        Public SpecificStorage As Double ' Local value for transient cases (Ss) [1/m]
        Public Porosity As Double        ' Local value for transient seepage velocities (n) [-]
        Public dt As Double             ' Local calculated value for transient time step [d]
        Public ConvergedThisStep As Boolean ' Have we reached convergence of this timestep
        Public SourceSink As Double ' Represents volumetric source (+ve, e.g., injection) or sink (-ve, e.g., extraction) terms in m3/s. Used to incorporate wells, boundary recharge, or infiltration in transient models.
        Public Infiltration As Double ' Infiltration dWDT in m3/s
        Public H_boundary_prev As Double 'Boundary head for next time-step
        Public IsTimeDependentBC As Boolean ' Does boundary condition change from one timestep to next?

        ' =========================================================================
        ' UNSTEADY FLOW PROPERTIES
        ' =========================================================================
        ' Soil water properties (Van Genuchten model)
        Public WaterContent As Double           ' Volumetric water content (theta) [-]
        Public WaterContent_prev As Double      ' Volumetric water content from previous timestep
        Public Saturation As Double             ' Degree of saturation (S = theta/n) [0-1]
        Public Saturation_prev As Double        ' Saturation from previous timestep
        Public MatricSuction As Double        ' Matric suction head (m water) [negative in unsaturated zone]
        Public MatricSuction_prev As Double   ' Previous timestep value
        Public Kr As Double                     ' Relative permeability [0-1]
        Public Kr_prev As Double                ' Previous timestep value
        Public kx_unsat As Double               ' Unsaturated horizontal hydraulic conductivity [m/d]
        Public ky_unsat As Double               ' Unsaturated vertical hydraulic conductivity [m/d]

        ' Van Genuchten parameters (per soil layer)
        Public MoistureCapacity As Double     ' Specific moisture capacity dθ/dψ [1/m]
        Public WaterContentResidual As Double ' Residual water content [-]
        Public WaterContentSaturated As Double ' Saturated water content [-]

        ' Transient numerical solution tracking
        Public Residual As Double       ' Current residual error for convergence [m]
        Public Jacobian As Double       ' Current diagonal Jacobian value [-]
        Public IterationCount As Integer  ' Number of iterations for current timestep
        Public MaxIterationsReached As Boolean  ' Flag if max iterations exceeded

        ' Hysteresis tracking (wetting/drainage path)
        Public AirEntryValue As Double  ' Matric suction at which air enters (hysteresis) [m water]
        Public Hysteresis As Boolean    ' Hysteresis flag (wetting/drainage)
        Public DrainingPath As Boolean  ' True = drainage, False = wetting

        ' Temperature-vapor group
        Public TemperatureEffects As Boolean ' Include temperature effects on vapor flux?
        Public VaporFlux As Double  ' Watervapor flux due to temperature gradient [m3/s]
        Public RelativeHumidity As Double ' Surface relative humidity = e^(MatricSuction*g/(C_p*T_k)) [-]

        ' Evaporation/infiltration (surface processes)
        Public PondingDepth As Double        ' Depth of water ponding on surface [m] (surface boundary condition)
        Public InfiltrationCapacity As Double    ' Maximum infiltration rate from surface [m/d]
        Public EvapotranspirationRate As Double  ' Actual evapotranspiration rate at soil surface [m/d]
        Public RootWaterUptake As Double      ' Transpiration water extraction from root zone [m3/m3/d]

        'General Values
        Public HasMaxHead As Boolean         ' Flag [True/False] whether node has an artificially elevated piezometric head (e.g., injected or correction applied).
        Public MaxHead As Double             ' [m] Imposed max limit for piezometric head (if HasMaxHead is True).
        Public Vx As Double                  ' [m/s] Horizontal Darcy velocity. Positive = flow left-to-right .
        Public Vy As Double                  ' [m/s] Vertical Darcy velocity. Positive = upward flow.


        ' gradients
        Public n As Integer 'ΑΡΙΘΜΟΣ ΓΕΙΤΟΝΙΚΩΝ
        Public I() As Integer '[m] Χ ΑΠΟΣΤΑΣΗ ΚΟΜΒΟΥ ΑΠΟ ΤΟ ΚΟΜΒΟ Ι
        Public J() As Integer
        Public Fr() As Double '[kN/m] ΔΥΝΑΜΗ ΜΕΤΑΞΥ ΚΟΜΒΩΝ
        Public IsAboveGWT As Boolean
        Public SVT As Double
        Public SVE As Double
        Public qZ As Double 'point-loads
        Public qZtemp As Double 'point-loads
        Public qZperm As Double 'point-loads
        Public FS As Double
        Public FShyd As Double
        Public OnWallIndex As Integer
        Public nPoisson As Double
    End Structure

End Module

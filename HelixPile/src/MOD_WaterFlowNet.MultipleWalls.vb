Partial Module MOD_WaterFlowNet

    Partial Public Class FlowNetCalculator

        ''' <summary>
        ''' Builds the multiple-wall flow grid in MyST.Pwp with its boundaries and water-table nodes
        ''' (fixed heads). Ny_A, nxW and nyW are outputs.
        ''' </summary>
        Private Shared Sub Set_FlowGridMultipleWalls(ByVal MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef GRF As MODgraphs.GraphSetting, ByRef MySoils As List(Of MODsoils.Soil),
                                                     ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByVal MyB As MOD_BoringClass.Boring,
                                                     ByRef UseCustomLineMode As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Ny_A() As Integer, ByRef nxW() As Integer, ByRef nyW() As Integer)
            Set_GroundWaterGrid_MultWalls(MyN, MyST, MyST.Pwp, GRF, Ny_A, nxW, nyW, MySoils, tempUserCode, MyB, DS, UseCustomLineMode, P3)
            Set_FullFlowNodes_MultWALLS(MyN, MyST.Pwp, Ny_A, nxW, nyW, DS)
            Set_DefaultFlowBoundaries_MultWALLS(MyN, MyST, MyST.Pwp, nxW, nyW, DS)
            ' the water-table node of every column is a fixed head (as in the one- and two-wall solvers)
            For i As Integer = 0 To MyST.Pwp.GetUpperBound(0)
                If Ny_A(i) >= 0 Then MyST.Pwp(i, Ny_A(i)).DefinedHead = True
            Next
        End Sub

        ''' <summary>Pore pressures on the grid and on every wall, flows per wall and the velocity field.</summary>
        Private Shared Sub Finish_FlowMultipleWalls(ByVal MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef MyU As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                                    ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Ny_A() As Integer, ByRef nxW() As Integer)
            PlaceU_FiniteDifferenceFlow(MyST.Pwp, MyU, DS.ProjectInfo, DS.Staging(0).Water)
            U_Wall_FlowNet_MultWalls(MyN, MyST.Pwp, MyU, DS.ProjectInfo, DS, P3)
            CalculateWaterFlowsMultWalls(MyN, MyST.Pwp, Ny_A, nxW, DS)
            CalculateVelocityField(MyST.Pwp)
        End Sub

        ''' <summary>
        ''' Steady seepage past several walls: the finite-difference head solution (Laplace equation,
        ''' Gauss-Seidel iterations, or the FEM routine for water mode 7) on the multiple-wall grid,
        ''' then wall pressures and flows, as the one- and two-wall solvers do. Any exception leaves
        ''' FlowNetIsCalculated False.
        ''' </summary>
        Public Shared Sub Solve_FiniteDifferenceFlowMultipleWalls(ByVal MyN As Integer, ByVal Niter As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef GRF As MODgraphs.GraphSetting,
                                                                  ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                                                  ByRef DS As MOD_DesignSection.DesignSection, ByVal MyB As MOD_BoringClass.Boring, ByRef UseCustomLineMode As Boolean,
                                                                  ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim Ny_A(), nxW(), nyW() As Integer
            Try
                Set_FlowGridMultipleWalls(MyN, MyST, GRF, MySoils, tempUserCode, DS, MyB, UseCustomLineMode, P3, Ny_A, nxW, nyW)
                If MyST.Water.Mode = 7 Then
                    Perform_FiniteDifferenceFlowIterationsFEM(DS, MyN, MyST.Pwp)
                Else
                    Perform_FiniteDifferenceFlowIterations(MyST.Pwp, Niter, Ny_A)
                End If
                MyST.FlowNetIsCalculated = True
                Finish_FlowMultipleWalls(MyN, MyST, MyU, DS, P3, Ny_A, nxW)
            Catch ex As Exception
                MyST.FlowNetIsCalculated = False
            End Try
        End Sub

        ''' <summary>
        ''' Transient seepage past several walls over MyST.Water.TransientDuration days (implicit Euler
        ''' time stepping of the storage equation with a moving water table, the module's loops). The
        ''' start heads follow Water.TransientInitializeMode: 0 the previous stage's steady flow net
        ''' (when its grid matches, else as 1), 1 hydrostatic from the previous stage's pore pressures,
        ''' 2 the same for the SoilType 1 nodes only. Adaptive time steps use the multi-phase loop,
        ''' otherwise the fixed-step loop. Niter is kept for the callers' form (each step iterates to
        ''' the stage's tolerance). Any exception leaves FlowNetIsCalculated False.
        ''' </summary>
        Public Shared Sub Solve_FiniteDifferenceFlowMultipleWallsTransientFlow(ByVal MyN As Integer, ByVal Niter As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef GRF As MODgraphs.GraphSetting,
                                                                               ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                                                               ByRef DS As MOD_DesignSection.DesignSection, ByVal MyB As MOD_BoringClass.Boring, ByRef UseCustomLineMode As Boolean,
                                                                               ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim Ny_A(), nxW(), nyW() As Integer
            MyST.Water.TransientSurfaceIsCalculated = False
            Try
                Set_FlowGridMultipleWalls(MyN, MyST, GRF, MySoils, tempUserCode, DS, MyB, UseCustomLineMode, P3, Ny_A, nxW, nyW)
                Dim Prev As Integer = Math.Max(MyN - 1, 0)
                Dim Mode As Integer = MyST.Water.TransientInitializeMode
                If Mode = 0 Then
                    Mode = 1
                    Try
                        Dim PP(,) As MODwater.GroundWaterPoint = DS.Staging(0).S(Prev).Pwp
                        If MyN > 0 AndAlso DS.Staging(0).S(Prev).FlowNetIsCalculated AndAlso PP IsNot Nothing AndAlso
                           PP.GetUpperBound(0) = MyST.Pwp.GetUpperBound(0) AndAlso PP.GetUpperBound(1) = MyST.Pwp.GetUpperBound(1) Then
                            For i As Integer = 0 To PP.GetUpperBound(0)
                                For j As Integer = 0 To PP.GetUpperBound(1)
                                    If MyST.Pwp(i, j).IsActive AndAlso Not MyST.Pwp(i, j).DefinedHead Then MyST.Pwp(i, j).H = PP(i, j).H
                                Next
                            Next
                            Mode = -1
                        End If
                    Catch ex As Exception
                    End Try
                End If
                If Mode > 0 Then InitializeWaterHeadsFromPreviousStage(MyST.Pwp, MySoils, DS, Prev, Mode)
                InitializeTransientFields(MyST.Pwp, MySoils, MyB, DS, P3, MyN, DS.Water(0).g)
                SetMovableIntitialGridPoints(MyN, MyST.Pwp, nxW, nyW, Ny_A, DS)
                If MyST.Water.UseAdaptiveTimeStep Then
                    PerformTransientTimeSteppingLoop_MultiPhase(MyST, Ny_A, nxW, nyW, DS, MyN, MyU, P3)
                Else
                    PerformTransientTimeSteppingLoop_FixedTimeStep_NoLearning(MyST, Ny_A, nxW, nyW, DS, MyN, MyU, P3)
                End If
                MyST.FlowNetIsCalculated = True
                Finish_FlowMultipleWalls(MyN, MyST, MyU, DS, P3, Ny_A, nxW)
            Catch ex As Exception
                MyST.FlowNetIsCalculated = False
            End Try
        End Sub

    End Class
End Module

Partial Module MOD_DesignSection
    Partial Public Class DesignSection
        ''' <summary>
        ''' Full staged finite element run of this section: model generation (loadFEM), the external
        ''' FEMengine, stage flags from its exit code and import of the finished stages.
        ''' </summary>
        Public Sub PerformFEM(ByRef DSindex As Integer, ByRef DS As DesignSection, ByRef MySL As List(Of MODsoils.Soil), ByRef MyScratch As MOD_ScratchWriter.ScratchWriter)
            RunFEMengine(DSindex, DS, MySL, MyScratch, False)
        End Sub

        ''' <summary>
        ''' Runs only the groundwater flow part of the FE model (engine option runOnlyFlow); the flow
        ''' results stay in the results folder for the water pressure routines.
        ''' </summary>
        Public Sub PerformFEMonlygroundflow(ByRef DSindex As Integer, ByRef DS As DesignSection, ByRef MySL As List(Of MODsoils.Soil), ByRef MyScratch As MOD_ScratchWriter.ScratchWriter)
            RunFEMengine(DSindex, DS, MySL, MyScratch, True)
        End Sub

        Private Sub RunFEMengine(ByRef DSindex As Integer, ByRef DS As DesignSection, ByRef MySL As List(Of MODsoils.Soil), ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByVal OnlyFlow As Boolean)
            Dim engine As String = FEMgetEngineFolder() & "FEMengine.exe"
            If DS.femInteractorSYS Is Nothing OrElse Not IO.File.Exists(engine) Then
                Dim msg As String = "Finite element engine not found (" & engine & "). FEM analysis not performed."
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(msg)
                If Not OnlyFlow Then
                    For iW As Integer = 0 To DS.GetNumberOfWalls()
                        For i As Integer = 0 To DS.GetNumberOfStages()
                            DS.Staging(iW).S(i).FEM_IsCalculated = False
                            DS.Staging(iW).S(i).FEM_ResultsAvailable = False
                        Next
                    Next
                End If
                Exit Sub
            End If

            loadFEM(DSindex, DS, MySL, MyScratch)
            Dim modelFolder As String = FEMgetModelFolder(DSindex)
            Dim resultsFolder As String = FEMgetRegultsFolder(DSindex)
            DS.femInteractorSYS.RecordModel(modelFolder)

            Dim pStart As New ProcessStartInfo()
            pStart.FileName = engine
            ' model folder, results folder, disp_x, disp_y[, mode] as systematicFEMmodel3D.RunAnalysis
            pStart.Arguments = """" & modelFolder & """ """ & resultsFolder & """ 0 0" & If(OnlyFlow, " runOnlyFlow ", "")
            pStart.WorkingDirectory = FEMgetSolutionsFolder(DSindex)
            pStart.WindowStyle = ProcessWindowStyle.Hidden
            Dim proc As Process = Process.Start(pStart)
            proc.WaitForExit()
            Dim returnCode As Integer = proc.ExitCode
            proc.Dispose()
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("Finite element engine exit code: " & returnCode)
            If OnlyFlow Then Exit Sub

            adjustReturnCode(returnCode, DS)
            For stg As Integer = 0 To DS.GetNumberOfStages()
                If DS.Staging(0).S(stg).FEM_ResultsAvailable Then
                    DS.femInteractorSYS.ImportDataStructDyna_Basics(resultsFolder, DSindex, stg, DS, 0)
                End If
            Next
            DS.AdjustMomentShearSupportFEM()
            DS.SetLeftRightMomentsFEMslabs()
            DS.PassSupportElementAxialForcesFromFEM()
            DS.PassSupportPileAxialForcesFromFEM()
        End Sub
    End Class
End Module

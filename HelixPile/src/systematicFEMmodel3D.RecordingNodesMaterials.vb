' Writes the finite element model to text files in a per-run model folder, and gives the value
' ranges used to display soil and shell results. RecordModel first empties and recreates the model
' and results folders, then calls the writers in a fixed order, each opening its own file under
' the model folder. The flag IgnoreGF_localProperties picks which pair of stage writers runs. The
' min/max routines take local extremes from a results object and, when the project's all-stages
' scaling option is set, widen them with stored global extremes.
Imports MOD_3D_Project

Partial Class systematicFEMmodel3D


    'unique identifier


#Region "results"

    ''' <summary>
    ''' An index of -1 or less leaves vmax and vmin as the caller passed them in.
    ''' </summary>
    Public Sub getSoilResultsMinMax(ByRef vmax As Double, ByRef vmin As Double, ByRef MySoilFEMresults As Integer)
        If MySoilFEMresults > -1 Then
            'find max min within the local SoilResults
            vmax = SoilResults.getmaxValue(MySoilFEMresults)
            vmin = SoilResults.getminValue(MySoilFEMresults)
            If project.FEM3D_modelproperties.ViewMaxScalesAllStages Then
                Dim lvmax = project.systematic3d.GlobalMaxMin.getmaxSoilValue(MySoilFEMresults)
                Dim lvmin = project.systematic3d.GlobalMaxMin.getminSoilValue(MySoilFEMresults)
                'try find the global max min
                If lvmax IsNot Nothing And lvmin IsNot Nothing Then
                    vmax = Math.Max(lvmax, vmax)
                    vmin = Math.Min(lvmin, vmin)
                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' Works like the soil version, but takes local extremes from the passed coordinator and skips
    ''' the global step when project is Nothing.
    ''' </summary>
    Public Sub GetShellResultsMinMax(ByRef o As shellResultsCoordinator, ByRef vmax As Double, ByRef vmin As Double, ByRef MySlabFEMresults As Integer)
        If MySlabFEMresults > -1 Then
            'find max min within the local shell results
            vmax = o.getmaxValue(MySlabFEMresults)
            vmin = o.getminValue(MySlabFEMresults)
            If Not IsNothing(project) Then
                If project.FEM3D_modelproperties.ViewMaxScalesAllStages Then
                    Dim lvmax = project.systematic3d.GlobalMaxMin.getmaxValueShell(MySlabFEMresults)
                    Dim lvmin = project.systematic3d.GlobalMaxMin.getminValueShell(MySlabFEMresults)
                    'try find the global max min
                    If lvmax IsNot Nothing And lvmin IsNot Nothing Then
                        vmax = Math.Max(lvmax, vmax)
                        vmin = Math.Min(lvmin, vmin)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Additional info"


    Public Sub RenderAdditionalInfoTopLeft(ByRef stg As Integer, ByRef xo As Double, ByRef yo As Double)

    End Sub

#End Region

#Region "RECORDING"
    Public Sub RecordModel()
        'record nodes elements 
        Dim dir As String = FEMsolutionsDirectory + "FEM3D\" + DSindex + "\model"
        'global constraints materials sections stages 
        CreateDeleteDirectory()
        recordNodes(dir)
        recordElements(dir)
        exportConstraints(dir)
        recordMaterials(dir)
        recordUniaxialMaterials(dir)
        recordSections(dir)
        ' Exactly one of the two stage/flow-stage pairs is written.
        If IgnoreGF_localProperties Then
            recordStagesNOGF_local(dir)
            recordFlowStagesNOGF_local(dir)
        Else
            recordStages(dir)
            recordFlowStages(dir)
        End If
        recordTimeHistories(dir)


    End Sub

    Public Sub CreateDeleteDirectory()
        Dim dir As String = FEMsolutionsDirectory + "FEM3D\" + DSindex + "\model"
        'make directory if not exist
        If My.Computer.FileSystem.DirectoryExists(dir) Then
            ' DeleteAllContents removes files left by an earlier run before the folder is
            ' recreated empty.
            My.Computer.FileSystem.DeleteDirectory(dir, FileIO.DeleteDirectoryOption.DeleteAllContents)
            My.Computer.FileSystem.CreateDirectory(dir)
        Else
            My.Computer.FileSystem.CreateDirectory(dir)
        End If
        ' The results folder is also cleared, so old results never sit beside a new model.
        dir = FEMsolutionsDirectory + "FEM3D\" + DSindex + "\results"
        'make directory if not exist
        If My.Computer.FileSystem.DirectoryExists(dir) Then
            My.Computer.FileSystem.DeleteDirectory(dir, FileIO.DeleteDirectoryOption.DeleteAllContents)
            My.Computer.FileSystem.CreateDirectory(dir)
        Else
            My.Computer.FileSystem.CreateDirectory(dir)
        End If
    End Sub



    Public Sub recordNodes(ByVal dir)
        Dim inname As String = dir & "\nodes.txt"

        Using sw As New System.IO.StreamWriter(inname)
            For i = 0 To Nodes.Count - 1
                ' One space-separated line per node: id, x, y, z, Ndof, in list order.
                sw.WriteLine(Nodes(i).id & " " & Nodes(i).x & " " & Nodes(i).y & " " & Nodes(i).z & " " & Nodes(i).Ndof)
            Next


        End Using





    End Sub

    Public Sub recordUniaxialMaterials(ByVal dir)
        Dim inname As String = dir & "\uniaxialmaterials.txt"

        Using sw As New System.IO.StreamWriter(inname)
            For i = 0 To UniaxialMaterials.Count - 1
                ' Each material writes its own lines through the shared writer.
                UniaxialMaterials(i).record(sw)
            Next


        End Using


    End Sub
    Public Sub recordSections(ByVal dir)
        Dim inname As String = dir & "\sections.txt"

        Using sw As New System.IO.StreamWriter(inname)
            For i = 0 To FiberSections.Count - 1
                FiberSections(i).record(sw)
            Next


        End Using


    End Sub

    Public Sub recordMaterials(ByVal dir)
        Dim inname As String = dir & "\materials.txt"


        Using sw As New System.IO.StreamWriter(inname)

            ' The loop starts at 1, so Soils(0) gets no material line; the soil index is passed as
            ' both arguments.
            For isoil = 1 To project.Soils.Count - 1
                If project.Soils(isoil).userDefinedFEMmodel = True Then
                    userDefinedMaterials(isoil, isoil, sw)
                Else
                    simplifiedAnalysisCorellatedMaterials(isoil, isoil, sw)
                End If

            Next


            ' Concrete ids start at Soils.Count, after the soil ids; with 4 soils, Concrete(0)
            ' gets id 4.
            For i = 0 To project.Concrete.GetUpperBound(0)
                Dim id = project.Soils.Count + i
                ' SI divides E by ConvDX squared, for example 100 with ConvDX 2 gives 25; other
                ' systems multiply by ConvE.
                If project.GeneralInfo.UnitSystem = unitsystem.SI Then
                    Dim E As Double = Project3D.Concrete(i).E / (project.GeneralInfo.ConvDX ^ 2)
                    ' The same E is written three times, followed by fixed constants and the
                    ' drained keyword; E comes from Project3D.Concrete while v comes from
                    ' project.Concrete.
                    sw.WriteLine("MohrCoulombSmoothOpt " & id & " " & E & " " & E & " " & E & " " & 0 & " " & 1 & " " & project.Concrete(i).v & " " & 1000000 & " " & 0.1 & " " & 0.1 & " " & 0.9 & " drained ")
                Else
                    Dim E As Double = Project3D.Concrete(i).E * project.GeneralInfo.ConvE
                    sw.WriteLine("MohrCoulombSmoothOpt " & id & " " & E & " " & E & " " & E & " " & 0 & " " & 1 & " " & project.Concrete(i).v & " " & 1000000 & " " & 0.1 & " " & 0.1 & " " & 0.9 & " drained ")
                End If
            Next

        End Using


    End Sub

#End Region

End Class

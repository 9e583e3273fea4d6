''' <summary>
''' Applies a concentrated load at one x position and a depth set for each stage, taking its
''' coordinates, per-stage forces and activity flags from a LineLoad. AddinMesh creates a standalone
''' mesh node at every stage depth. At output time, recordStage writes a pointload line for the node
''' at that position only when this object and the stage's load are both active.
''' </summary>
Class PointLoadSoil
    'output plaxis
    Public PointLoad As Boolean = True 'if false distributed load
    Public Onwall As Boolean = False
    Public active As Boolean = False
    Public meshDensitySoil As Double
    Public load As LineLoad
    Public Sub New(ByRef load)
        Me.load = load
    End Sub
    Public Sub New(ByRef load1 As LineLoad, ByRef LF As List(Of Double))
        'convert from linear to point load
        load1.Copy(load, False)
        ' Stages beyond the last factor reuse it: with two factors and five stages, stage 0 uses
        ' LF(0) and stages 1 to 4 use LF(1).
        Dim nF As Integer = Math.Min(LF.Count - 1, load1.IsActive.GetUpperBound(0))
        For z = 0 To load.IsActive.GetUpperBound(0)
            Dim id As Integer = Math.Min(nF, z)
            load.Px(z) *= LF(id)
            load.Pz(z) *= LF(id)
        Next
    End Sub
    Public Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))
        'Add load in mesh
        For i = 0 To load.Z.GetUpperBound(0)

            Dim id1 As Integer = mesh.CheckIfExistingElseNewPoint(load.X, load.Z(i), meshdensitysOIL, True)
            mesh.addSoleNode(id1)

        Next
    End Sub
    Public Sub addMeshField(ByRef mesh As meshGMSH, ByVal lsoil As Double)

    End Sub
#Region "Receive load"
    Public Sub recordStage(ByVal factor, ByRef nodelist, ByVal outputFile, ByVal stg)

        If active = True And load.IsActive(stg) = True Then
            activateLoad(factor, nodelist, outputFile, stg)
        End If
    End Sub
    Public Sub activateLoad(ByVal factor, ByRef nodelist, ByVal outputFile, ByVal stg)
        For i = 0 To nodelist.count - 1
            ' Coordinates are compared after rounding to four decimals and the first match wins;
            ' Pz is written negated, and a message box appears if no node matches.
            If Math.Round(nodelist(i).x, 4) = Math.Round(load.X, 4) And Math.Round(nodelist(i).y, 4) = Math.Round(load.Z(stg), 4) Then
                outputFile.WriteLine("pointload " & nodelist(i).id & " " & factor * load.Px(stg) & " " & -factor * load.Pz(stg))
                Return
            End If
        Next
        MsgBox("point load on soil not found.")
    End Sub
#End Region
End Class

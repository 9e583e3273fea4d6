''' <summary>
''' Marks a region of soil, given by an extruded volume, whose material can be changed stage by
''' stage. FindSoilNodesAndElements gathers the soil tetrahedra whose centroids fall inside the
''' region, and recordStage writes material-change commands for them using the per-stage MatChange
''' and MatIdChange arrays.
''' </summary>
Public Class FEsoilzoneVolume3D
    Public Tag As String
    Public volume As FEgenericExtrudedVolume3D
    Public MatChange() As Boolean
    Public MatIdChange() As Integer


    Sub New(ByRef tag As String, ByRef vol As FEgenericExtrudedVolume3D, ByRef MatChange() As Boolean, ByRef MatIdchange() As Integer)
        Me.Tag = tag
        Me.volume = vol
        Me.MatChange = MatChange
        Me.MatIdChange = MatIdchange
    End Sub
    ''' <summary>
    ''' Uses the same box-then-inside centroid test as ConstructModel, adding the matching soil
    ''' elements to the region's element list.
    ''' </summary>
    Public Sub FindSoilNodesAndElements(ByRef soilelements As List(Of FEquadTetrahedral3D))
        For i As Integer = 0 To soilelements.Count - 1
            If volume.InMinMaxBox(soilelements(i).xc, soilelements(i).yc, soilelements(i).zc) Then
                If volume.pointInVolume(soilelements(i).xc, soilelements(i).yc, soilelements(i).zc) Then
                    volume.volumeElements.Add(soilelements(i))
                End If
            End If
        Next
    End Sub
    Public Sub updateGraphics(ByRef stg As Integer)
        If MatChange(stg) Then
            volume.updateGraphics(MOD_3D_Project.Project3D.Soils(MatIdChange(stg)).Color)
        End If
    End Sub
    Public Sub renderGraphics(ByRef stg As Integer)
        If MatChange(stg) Then
            volume.renderGraphics()
        End If
    End Sub
    Public Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If MatChange(stg) Then
            ' Checking stg <= 0 first keeps index stg-1 valid. A command is written only when the
            ' material differs from one set at the stage before. With MatChange all True and
            ' MatIdChange={2,2,5}, stage 1 is skipped and stage 2 writes 5.
            If stg <= 0 OrElse Not (MatChange(stg - 1) And MatIdChange(stg) = MatIdChange(stg - 1)) Then
                ' At stage 0, the commands are written only when disablestruct is True.
                If Not (stg = 0 And disablestruct = False) Then
                    For i As Integer = 0 To volume.volumeElements.Count - 1
                        outputfile.WriteLine("changeElementMaterial " & volume.volumeElements(i).eleId & " " & MatIdChange(stg))
                    Next
                End If
            End If
        End If


    End Sub

End Class

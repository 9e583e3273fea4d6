' Building.CopyStage, which AddStage, InsertStage and DeleteStage call to copy stage N1 into stage N2
' across the building, its base area load, floors, columns, beams, walls and footings.
Partial Module MOD_Buildings
    Partial Public Class Building
        ''' <summary>
        ''' Copies stage N1 into stage N2. Both must be within the resized stage arrays. Each group is
        ''' copied in its own Try, as the stage resizing does, so a group not built yet is skipped.
        ''' </summary>
        Public Sub CopyStage(ByVal N1 As Integer, ByVal N2 As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            Try
                IsActive(N2) = IsActive(N1)
            Catch ex As Exception
            End Try
            Try
                BaseArea.IsActive(N2) = BaseArea.IsActive(N1)
                BaseArea.qZ(N2) = BaseArea.qZ(N1)
                BaseArea.Z(N2) = BaseArea.Z(N1)
            Catch ex As Exception
            End Try
            Try
                For Each F As Floor In Floors
                    F.CopyStage(N1, N2)
                Next
            Catch ex As Exception
            End Try
            Try
                For Each C As BuildingColumn In Columns
                    CopyStage_BuildingColumn(C, N1, N2)
                Next
            Catch ex As Exception
            End Try
            Try
                For i = 0 To Beams.GetUpperBound(0)
                    CopyStage_BuildingBeam(Beams(i), N1, N2)
                Next
            Catch ex As Exception
            End Try
            Try
                For i = 0 To Walls.GetUpperBound(0)
                    CopyStage_BuildingWall(Walls(i), N1, N2)
                Next
            Catch ex As Exception
            End Try
            Try
                For Each FT As Footing In Foot
                    FT.CopyStage(N1, N2, DS)
                Next
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Module

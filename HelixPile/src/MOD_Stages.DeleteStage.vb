' Removes one construction stage, numbered MyN, from every staged collection of a design section
' and from the project's footings and buildings, and does nothing when the section has no stages.
' Each step runs in its own Try block, so a failure in one collection is swallowed and the later
' steps still run; only the first step shows an error message. The stage count nST is read before
' anything is removed and passed to helpers that need the old count.
Imports System.Math
Imports DeepEx
Imports DeepEx.UTIL
Imports System.Windows.Forms
Imports System.Data.Common

Imports System.Drawing.Drawing2D
Imports System.Linq.Enumerable
Imports DeepEx.Windows.APIhandler
Imports DeepEx.WindowsAPI

Partial Module MOD_Stages




    Public Sub DeleteStage(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        ' Captured before any deletion, so helpers such as Del_Stage_Wall, Del_Stage_Supports and
        ' Set_GroundWaterEL receive the stage count as it was before MyN was removed.
        Dim nST As Integer = DS.GetNumberOfStages()
        Dim ST As Integer
        Dim nST_deep As Integer = 0
        If nST > 0 Then
            Try
                ' Visits every index from 0 through GetNumberOfWalls inclusive and removes the
                ' stage from each wall's staging options.
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).DeleteStage(MyN)
                Next

            Catch ex As Exception
                ' This is the only step that reports a failure to the user; every later Try block
                ' discards its exception silently.
                MsgBox(ex.ToString, , MyProgName + ": Error deleting stage for stage options")
            End Try

            Try
                Call Delete_StageForCrews(TEAM, MyN)
            Catch ex As Exception

            End Try

            Try
                ' Wall results are read from the first staging entry only, together with the old
                ' stage count.
                Call Del_Stage_Wall(DS.Staging(0).Wres, MyN, nST)
            Catch ex As Exception

            End Try

            Try
                ' The stage removal for the whole wall element list is reached through its first
                ' element, and the full list is passed in.
                Call DS.WallElements(0).DeleteStage(MyN, DS.WallElements)
            Catch ex As Exception

            End Try

            Try
                Call DS.WaleBeams(0).DeleteStage(MyN, False, DS.WaleBeams)
            Catch ex As Exception

            End Try

            Try
                For ST = 0 To DS.LayerLines.Count - 1
                    Call DS.LayerLines(ST).RemoveStage(MyN)
                Next
            Catch ex As Exception

            End Try

            Try
                For ST = 0 To DS.PorePressureLines.Count - 1
                    Call DS.PorePressureLines(ST).RemoveStage(MyN)
                Next
            Catch ex As Exception

            End Try

            Try
                Dim SP_Max_index As Integer = DS.Supports.Count - 1
                Call Del_Stage_Supports(DS.Supports, MyN, nST)
            Catch ex As Exception

            End Try

            Try
                For ST = 0 To DS.SoilNails.Count - 1
                    Call DS.SoilNails(ST).DeleteStage(MyN)
                Next
            Catch ex As Exception

            End Try

            Try
                For ST = 0 To DS.SoilReinforcements.Count - 1
                    Call DS.SoilReinforcements(ST).DeleteStage(MyN)
                Next
            Catch ex As Exception

            End Try

            Try
                Call SoilNailFacing.DeleteStage(MyN, DS.SoilNailFacings)
            Catch ex As Exception

            End Try

            Try
                For ST = 0 To DS.SupportElements.Count - 1
                    Call DS.SupportElements(ST).DeleteStage(MyN, nST)
                Next
            Catch ex As Exception

            End Try

            Try
                If DS.LineLoads.Count > 0 Then
                    Call LineLoad.Delete_Stage_LineLoads(DS.LineLoads, MyN, nST)
                End If
            Catch ex As Exception

            End Try

            ' Runs after the line-load stage removal so that surface line loads are re-adjusted
            ' against the reduced stage set and the 3D project.
            Try
                For ST = 0 To DS.LineLoads.Count - 1
                    If DS.LineLoads(ST).IsSurface = True Then
                        Call AdjustSurfaceLineLoad(DS.LineLoads(ST), DS, P3)
                    End If
                Next
            Catch ex As Exception

            End Try

            Try
                Dim SUR_Max_index As Integer = DS.Surcharges.Count - 1
                Call Del_Stage_Surcharges(DS.Surcharges, MyN, nST)
            Catch ex As Exception

            End Try

            ' Surface surcharges are re-adjusted only after Del_Stage_Surcharges has removed the
            ' stage, matching the order used for line loads.
            Try
                For ST = 0 To DS.Surcharges.Count - 1
                    If DS.Surcharges(ST).IsSurface = True Then
                        Call AdjustSurfaceSurcharge(DS.Surcharges(ST), DS)
                    End If
                Next
            Catch ex As Exception

            End Try

            ' nST_deep becomes the largest stage count over all design sections in the project;
            ' for example, sections with 3 and 5 stages give 5.
            Try
                For ST = 0 To P3.DesignSections.GetUpperBound(0)
                    nST_deep = Math.Max(nST_deep, P3.DesignSections(ST).GetNumberOfStages)
                Next

            Catch ex As Exception

            End Try

            Try
                ' Footings drop the stage only when their IsActive array is longer than the
                ' deepest section needs; for example, an upper bound of 6 with nST_deep = 5
                ' erases, but 5 does not. Only the first footing is checked, and an empty list
                ' throws here, which the Catch absorbs.
                If P3.Footings(0).IsActive.GetUpperBound(0) > nST_deep Then
                    For i As Integer = 0 To P3.Footings.Count - 1
                        P3.Footings(i).Erase_Stage(MyN, DS)
                    Next
                End If
            Catch ex As Exception


            End Try
            Try
                Call Set_GroundWaterEL(DS.Staging(0).Water, MyN, nST, DS, 0)
            Catch ex As Exception

            End Try

            Try
                nST = DS.GetNumberOfStages()
                ' Buildings use the same test against nST_deep as footings, again checked through
                ' the first building only.
                If P3.Buildings(0).IsActive.GetUpperBound(0) > nST_deep Then
                    For i As Integer = 0 To P3.Buildings.Count - 1
                        P3.Buildings(i).DeleteStage(MyN, DS, P3)
                    Next

                End If
            Catch ex As Exception

            End Try

            Try
                Call PrescribedLoad.DeleteStage_PrescribedLoads(DS.PrescribedLoads, MyN)
            Catch ex As Exception

            End Try

            Try
                For ST = 0 To DS.MomentLoads.Count - 1
                    DS.MomentLoads(ST).DeleteStage(MyN)
                Next
            Catch ex As Exception

            End Try
            Try
                Call SOIL_CHANGE.Delete_Stage_ForSoilChange(DS.Soil_Changes, MyN)

            Catch ex As Exception

            End Try

            Try
                For ST = 0 To DS.MAT_Changes.Count - 1
                    DS.MAT_Changes(ST).DeleteStage(MyN)
                Next

            Catch ex As Exception

            End Try

            ' Called outside any Try block, so an exception here propagates to the caller and
            ' stops the steps that follow.
            HeelBlocks_DeleteStage(DS, MyN)
            Try
                If DS.Trains.Count > 0 Then
                    For i As Integer = 0 To DS.Trains.Count - 1
                        DS.Trains(i).DeleteStage(MyN)
                    Next
                End If
            Catch ex As Exception

            End Try
            ' Recomputes embankment base points for all stages and trains once the trains' stage
            ' entries have been removed; like the heel-block call, it is not guarded.
            TrainTrackLoad.SetEmbankmentBasePTSallStagesAllTrains(DS, P3)

            Try
                For Each TUN In DS.TunnelInstances
                    TUN.DeleteStage(MyN)
                Next
            Catch ex As Exception

            End Try
            Try
                SoilZone.DeleteStage(MyN, DS.SoilZones)
            Catch ex As Exception

            End Try
            Try
                StoneColumn.DeleteStage(MyN,DS.StoneColumns)
            Catch ex As Exception

            End Try

            ' Also unguarded, so a failure here reaches the caller.
            SlopeStabilityStageAssumptions.DeleteStage(myN, DS.SlopeStageAssumptions)
        End If
    End Sub

    ''' <summary>
    ''' Forwards the stage removal and the pre-deletion stage count to each support in turn; an
    ''' empty list does nothing.
    ''' </summary>
    Public Sub Del_Stage_Supports(ByRef SP As List(Of Support), MyN As Integer, nST As Integer)
        If SP.Count - 1 >= 0 Then
            For Each S In SP
                Call S.DeleteStage(MyN, nST)
            Next S
        End If
    End Sub

End Module

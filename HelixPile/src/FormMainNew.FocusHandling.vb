' Syncs the current design section, and on Enter also the stage, with the UI when this control
' gains focus, invalidating the parent form only on a change, then moves keyboard focus to the
' command box.
Imports DevExpress.XtraTreeList.Internal
Imports MathNet.Numerics
Imports TIN
Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Target is late-bound, so it must expose CreateGraphics; the Using block disposes the
    ''' Graphics.
    ''' </summary>
    Sub ClearMe(ByRef target As Object)
        Using g As Graphics = CType(target.CreateGraphics, Graphics)
            g.Clear(Color.Yellow)
        End Using
    End Sub

    Sub GetMyFocus(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        WhatCalledMe = "1: FormMain_New.vb . Me.GotFocus"
        ' Drawing errors are swallowed so focus still reaches the command box.
        Try
            Call DrawBuffered()
        Catch ex As Exception

        End Try
        Try

            If Not nSectionCur = nDesignSection Then
                nDesignSection = nSectionCur
                Me.ParentForm.Invalidate()
            End If
        Catch ex As Exception

        End Try
        MTXT_Command.Focus()
    End Sub

    Sub Me_Focused(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter

        Try

            WhatCalledMe = "1: FormMain_New.vb . Me.focused"
            If Not nSectionCur = nDesignSection Then
                nDesignSection = nSectionCur
                Me.ParentForm.Invalidate()
            End If
            If Not Project3D.DesignSections(nSectionCur).StageCur = TBC_Stages.SelectedIndex Then
                ' Clamps the tab index into the stage range: index 5 with 3 stages gives 2, and
                ' index -1 becomes 0 on the next line.
                Project3D.DesignSections(nSectionCur).StageCur = Math.Min(TBC_Stages.SelectedIndex, Project3D.DesignSections(nSectionCur).Stages.Count - 1)
                Project3D.DesignSections(nSectionCur).StageCur = Math.Max(Project3D.DesignSections(nSectionCur).StageCur, 0)
                Me.ParentForm.Invalidate()
            End If
        Catch ex As Exception

        End Try
        MTXT_Command.Focus()

    End Sub

End Class

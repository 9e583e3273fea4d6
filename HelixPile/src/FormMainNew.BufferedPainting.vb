' Redraws the control through a double buffer whenever it is painted or resized. Each call to
' DrawBuffered takes a fresh buffer from the current BufferedGraphicsManager context, clears it to
' white, and draws the current design section. It then overlays the detection paths and the pile
' result tracks, copies the buffer to the screen and releases it. The Paint and Invalidated
' handlers also reset ClickIs to -1 when ResetClicks is set.
Imports GeometryLibNET3D
Imports DevExpress.CodeParser
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Skins

Imports System.Numerics
Imports netDxf.Entities
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GeometryLibNET3D.MOD_DelaunayPly
Imports MathNet.Numerics
Imports Point = System.Drawing.Point
Imports GeometryLibNET3D.MOD_Faces3D
Imports Point3Dd = GeometryLibNET3D.Point3Dd
Imports HelixPile.MOD_Piles
Imports GeometryLibNET3D.mod_List3D
Imports GeometryLibNET3D.ModUtilidades
Imports HelixPile.MOD_PileResultsTracker
Imports HelixPile.MOD_LoadPattern
Imports System.ComponentModel.Design
Imports DeepEx2.DeepEx
Imports Point2Dd = GeometryLibNET3D.Point2Dd
Imports System.Drawing.Drawing2D
Imports System.Math
Imports netDxf
Imports HelixPile.MOD_PileTypes
Imports GeometryLibNet
Imports GeometryLibNet.ModuleGeometry
Imports GeometryLibNet.bars
Imports HelixPile.ModMain
Imports ETABSv1.ObjectsComponents
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.XtraPrinting.PV
Imports DevExpress.Data.Diagnostics
Imports GeometryLibNet.Module_GeometricTransformation
Imports Word = Microsoft.Office.Interop.Word
Imports DevExpress.XtraExport
Imports DevExpress.XtraSpreadsheet.Commands
Imports DeepEx2.DeepEx.DeepEx
Imports GeometryLibNet.modFuncoes
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_PileOptimum
Imports DevExpress.XtraSpreadsheet.Export

Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl

    '********* Solução do Flicker na renderização ******************
    '********************************************************************

#Region "EVENT HANDLING"
    Private Sub Form_Paint(sender As Object, pe As PaintEventArgs) Handles Me.Paint
        '' adicionei A 3 04 2010
        If ResetClicks Then
            ' A value of -1 means no click is pending. The flag is cleared so the reset happens
            ' only once per request.
            ClickIs = -1
            ResetClicks = False
        End If
        '' fim adicionei A 3 04 2010

        DrawBuffered()

    End Sub

    Private Sub Form_validated(sender As Object, e As System.EventArgs) Handles Me.Validated

    End Sub

    Private Sub Form_Invalidate(sender As Object, e As System.EventArgs) Handles Me.Invalidated
        '' adicionei A 3 04 2010
        If ResetClicks Then
            ClickIs = -1
            ResetClicks = False
        End If
        '' fim adicionei A 3 04 2010

    End Sub
    Private Sub Form_Rezise(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' Any failing line is skipped and the next one runs, so a missing toolbar or status strip
        ' never stops the redraw below.
        On Error Resume Next
        ' Keeps the snap toolbar 52 pixels above the bottom edge. For example, a height of 600
        ' gives Top = 548.
        TLB_Snap.Top = Me.Height - 52
        MTXT_Command.Top = Me.StatusStrip1.Top + 3
        MTXT_Command.Width = Me.Width - 25

        DrawBuffered()
    End Sub
#End Region


#Region "DRAWING ROUTINES"

    ''' <summary>
    ''' The buffer is allocated over DisplayRectangle and bound to a Graphics made from this
    ''' control.
    ''' </summary>
    Private Sub DrawBuffered()

        currentContext = BufferedGraphicsManager.Current
        Dim formGraphics As Graphics = Me.CreateGraphics()
        myBuffer = currentContext.Allocate(formGraphics, Me.DisplayRectangle)
        Dim g As Graphics

        g = myBuffer.Graphics
        g.Clear(Color.White)


        Try
            ' While stages are being deleted, all drawing is skipped and the plain white buffer is
            ' still rendered at L0.
            If UserIsDeletingStagesNow Then GoTo L0

            ' Subtracting 1 on both sides cancels out, so this simply compares the stage count
            ' with the tab count.
            If Project3D.DesignSections(nSectionCur).Stages.Count - 1 <> TBC_Stages.TabPages.Count - 1 Then
                ' StageCur is saved first so the same tab can be reselected after the tabs are
                ' rebuilt.
                Dim tempStage As Integer = Project3D.DesignSections(nSectionCur).StageCur
                Update_TBstages(Project3D.DesignSections(nSectionCur), TBC_Stages)
                TBC_Stages.SelectedIndex = tempStage

                ' The drawing area excludes the Xo left offset and the Zo and ZB_Tlb bands at the
                ' bottom.
                Me.DrawProject(g, Me.Width - Xo, Me.Height - Zo - ZB_Tlb, nSectionCur)
                Me.Text = Project3D.DesignSections(nSectionCur).Name
                TLB_Snap.Top = Me.Height - 52
            Else
                Me.DrawProject(g, Me.Width - Xo, Me.Height - Zo - ZB_Tlb, nSectionCur)
                Me.Text = Project3D.DesignSections(nSectionCur).Name

            End If
            Try
                ' A failure here is written to the debug output and drawing continues.
                Me.UpdateMyDetectionPaths(Xo, Zo, Project3D.DesignSections(nSectionCur).StageCur, myBuffer.Graphics, SCLLOAD, limYmin, limYmax, MyFontMedium, MyFontSmall, SCLlineLoad)
            Catch ex As Exception
                ' Errors are only written to the debug output, so drawing continues.
                System.Diagnostics.Debug.WriteLine(ex.ToString)
            End Try

            Try
                Call PileResultTracks_DetectDraw(g, _
                       Project3D.DesignSections(nSectionCur), _
                     Project3D.DesignSections(nSectionCur).StageCur, _
                     MouseCur.X, MouseCur.Y)
            Catch ex As Exception

            End Try
            ' The flag is cleared only when nothing above it threw.
            Project3D.DesignSections(nSectionCur).UpdateDetectionPathsNow = False
        Catch ex As Exception
        End Try


        ' Keeps the command box 3 pixels below the top of the status strip.
        If MTXT_Command.Top <> Me.StatusStrip1.Top + 3 Then
            MTXT_Command.Top = Me.StatusStrip1.Top + 3

        End If
L0:


        ' Render copies the buffer onto formGraphics. Both are then disposed because a new pair is
        ' created on every call.
        myBuffer.Render()
        myBuffer.Dispose()
        formGraphics.Dispose()

    End Sub

#End Region


End Class

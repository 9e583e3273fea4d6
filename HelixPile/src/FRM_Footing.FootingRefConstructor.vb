' Opens a modal editor for one footing of the current design section and, after the dialog closes,
' applies the edits to the caller's footing. The constructor fills the controls from the footing
' and the material lists, then blocks in ShowDialog, and afterwards acts only if GetVals is True.
' Accepting over calculated results first asks before resetting them. It then copies the form
' back, recomputes the load groups in loading mode 1 and re-examines the section links. Dispose
' removes a newly added footing from the section when the dialog was not accepted.
Imports GMap.NET.WindowsForms.ToolTips
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DeepEx2.MathNet
Imports DeepEx2.VariableArray
Imports Clipper2Lib
Imports DeepEx2
Imports DeepEx2.MathNet.Numerics.LinearAlgebra
Imports DeepEx2.MathNet.Numerics.LinearAlgebra.Complex

Imports Word = Microsoft.Office.Interop.Word

Partial Friend Class FRM_Footing


    Inherits System.Windows.Forms.Form



    Sub New(ByVal iMode As Integer, ByRef footingref As MOD_Footings.Footing, ByVal nU As Integer, ByVal MyN As Integer,
            ByVal InputIsBuilding As Boolean, ByVal nBldg As Integer, ByVal ni As Integer, ByVal nj As Integer, ByVal nSectionCur1 As Integer)

        InitializeComponent()

        InitFormLocale(Me)

        nSectionCur = nSectionCur1
        nStages = DesignSections(nSectionCur).Nstages
        iStage = MyN
        UpdateMyUnits(nU)

        UpdateMaterialList(CBX_ConcreteMat, Project3D.Concrete)
        UpdateMaterialList(CBX_RebarMat, Project3D.RebarSteel)
        UpdateMaterialList(CBX_STEEL_MATERIAL, Project3D.Steel)

        MyXmin = MOD_3D_Project.DesignSections(nSectionCur).ProjectInfo.Left
        MyXmax = MOD_3D_Project.DesignSections(nSectionCur).ProjectInfo.Right

        ' The footing is copied into tempFT before the form is filled, and the strip data below is
        ' read from that copy, not from footingref.
        footingref.Copy(tempFT, True, False)

        PAN_LAT_FORCE.Visible = False

        UpdateMyForm(footingref, MyN)

        UpdateSlabReinfGeneral()

        UpdateSlabStripFormData(tempFT)
        '~~~~~~~~~~~~~~~~~~~~~~~~~~

        Call ShowDialog()

        ' ShowDialog blocks until the form closes, so this block runs only after the user
        ' dismisses it.
        Try


            If GetVals = True Then

                If IsCalculated Then
                    Dim sMessage = String.Concat("This action will reset all calculation results." & vbCrLf &
                                                 "Do you want to proceed?")
                    Beep()
                    Dim R = MsgBox(sMessage, vbYesNo, MyProgName + ": WARNING")
                    ' Declining leaves the footing and the existing results untouched and goes on
                    ' to the Hide and Dispose below.
                    If R <> vbYes Then Exit Try

                    IsCalculated = False
                    ResetCalculatedDesignSection(DesignSections(nSectionCur), False)
                End If

                ' This runs only after any needed reset is confirmed, so old results are cleared
                ' before the footing changes.
                Call GetMyForm(footingref, MyN)

                If footingref.LoadingMode = 1 Then
                    For Each LOADG In footingref.MyLoads
                        LOADG.CalculateAllLoadsAllStages(DesignSections(nSectionCur), -1)
                    Next
                End If

                ExamineAllLinks(nSectionCur, DesignSections())

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, vbOKOnly, "DEEP: Error with footing form")
        End Try

        ' Hiding and disposing run whether or not the edit was accepted, and any exception here is
        ' swallowed.
        Try
            Call Hide()
            Call Dispose()
        Catch ex As Exception

        End Try

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then

                ' Removal happens only when components exists. With nF1 = 0 the whole footing list
                ' is cleared. Otherwise nF1 is treated as one-based, so nF1 = 3 removes index 2.
                If NewFoot = True And GetVals = False Then
                    If nF1 = 0 Then
                        DesignSections(nSectionCur).Footings.Clear()
                    Else
                        DesignSections(nSectionCur).Footings.RemoveAt(nF1 - 1)
                    End If
                End If

                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub


    'Required by the Windows Form Designer
End Class

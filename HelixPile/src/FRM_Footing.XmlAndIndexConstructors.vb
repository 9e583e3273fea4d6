' Provides two ways to build the footing editing dialog: one sets up the form and records its
' controls into an XML document, the other edits a footing of the current design section. The
' editing constructor fills the form from the footing, shows it modally and acts on the result
' after it closes. When GetVals is set, it writes the form back to the footing, resetting any
' calculation results if the user agrees. When a newly added footing is cancelled outside building
' input, it removes that footing again.
Partial Friend Class FRM_Footing
    Inherits System.Windows.Forms.Form

    Public NewFoot As Boolean = False
    Private tempFT As New Footing(False)
    ''' <summary>
    ''' Stays False unless set elsewhere while the dialog is open; after ShowDialog it decides
    ''' whether the edits are written back.
    ''' </summary>
    Private GetVals As Boolean = False

    Public control_pressed As Boolean = False

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the designer.
        InitializeComponent()
        InitFormLocale(Me)
        AddControlFormToXml(Me, xDoc, node)
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(iMode As Integer, nF As Integer, nU As Integer, MyN As Integer, InputIsBuilding As Boolean, nBldg As Integer, ni As Integer, nj As Integer, nSectionCur1 As Integer)
        InitializeComponent()
        InitFormLocale(Me)
        nSectionCur = nSectionCur1
        CHK_rigidPerimeter.Visible = True
        nStages = DesignSections(nSectionCur).Nstages
        iStage = MyN
        ' Mode 0 marks a footing that was just appended; its index is kept in nF1 so a cancelled
        ' dialog can remove it.
        If iMode = 0 Then
            NewFoot = True
            nF1 = nF
        End If
        UpdateMyUnits(nU)
        UpdateMaterialList(CBX_ConcreteMat, Project3D.Concrete)
        UpdateMaterialList(CBX_RebarMat, Project3D.RebarSteel)
        UpdateMaterialList(CBX_STEEL_MATERIAL, Project3D.Steel)
        MyXmin = DesignSections(nSectionCur).ProjectInfo.Left
        MyXmax = DesignSections(nSectionCur).ProjectInfo.Right
        ' Fills the slab strip form data and grid from tempFT below.
        DesignSections(nSectionCur).Footings(nF).Copy(tempFT, True, False)
        PAN_LAT_FORCE.Visible = False
        UpdateMyForm(DesignSections(nSectionCur).Footings(nF), MyN)
        PopupMenu1.Items.Add(TOG_SHAPE_RECT)
        PopupMenu1.Items.Add(TOG_SHAPE_CIRC)
        PopupMenu1.Items.Add(TOG_SHAPE_TRIG)
        PopupMenu1.Items.Add(TOG_SHAPE_HEX)
        PopupMenu1.Items.Add(TOG_SHAPE_OCT)
        PopupMenu1.Items.Add(TOG_SHAPE_USER)
        UpdateSlabReinfGeneral()
        UpdateSlabStripFormData(tempFT)
        UpdateDVG_SlabStrips(DGV_R, tempFT)
        ' Blocks until the dialog closes; all later steps act on its outcome.
        ShowDialog()
        Try
            If GetVals Then
                If IsCalculated Then
                    Dim msg As String = "This action will reset all calculation results." & vbCrLf & "Do you want to proceed?"
                    Beep()
                    ' Declining leaves the footing and the existing results unchanged.
                    If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": WARNING") <> MsgBoxResult.Yes Then
                        Exit Try
                    End If
                    IsCalculated = False
                    ResetCalculatedDesignSection(DesignSections(nSectionCur), False)
                End If
                GetMyForm(DesignSections(nSectionCur).Footings(nF), MyN)
                ' In loading mode 1, loads are recomputed from the section after the new form
                ' values are read.
                If DesignSections(nSectionCur).Footings(nF).LoadingMode = 1 Then
                    DesignSections(nSectionCur).Footings(nF).CalculateAllLoads(DesignSections(nSectionCur))
                End If
                ExamineAllLinks(nSectionCur, DesignSections())
            ElseIf NewFoot And Not InputIsBuilding Then
                ' An index of 0 means the new footing was the only one, so the list is emptied;
                ' otherwise the last, appended entry is removed.
                If nF1 = 0 Then
                    DesignSections(nSectionCur).Footings.Clear()
                Else
                    DesignSections(nSectionCur).Footings.RemoveAt(DesignSections(nSectionCur).Footings.Count - 1)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.OkOnly, "DEEP: Error with footing form")
        End Try
        Try
            ' Errors while hiding or disposing are ignored.
            Me.Hide()
            MyBase.Dispose()
        Catch ex As Exception
        End Try
    End Sub

End Class

Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu

Partial Public Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set when the values entered in the form must be read back after the dialog closes.
    ''' </summary>
    Dim GetValsB As Boolean = False
    ''' <summary>
    ''' Initializes a list of user-defined soil codes.
    ''' </summary>
    ''' <remarks>
    ''' The list is used to store and manage collections of soil codes
    ''' categorized as "General_SoilCode". Soil codes in this list
    ''' may be populated or modified during the runtime execution of the program.
    ''' </remarks>
    Dim UserSoilCodes1 As New List(Of MOD_SoilCodes.General_SoilCode)

    ''' <summary>
    ''' Initializes a constructor for the FRM_SoilCodeSummary class that adds the form to an XML document.
    ''' </summary>
    ''' <param name="xDoc">Reference to the XML document.</param>
    ''' <param name="node">Reference to the XML element representing form or control data in the document.</param>
    ''' <remarks>
    ''' The constructor initializes components and adds the specified form to the XML document.
    ''' </remarks>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()
        ' This overload never fills the grids or shows the dialog. It only builds the controls and
        ' passes the form to AddControlFormToXml.
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' Represents a form for managing and displaying soil code summaries.
    ''' </summary>
    ''' <param name="DSindex">An integer representing the data source index for the form.</param>
    ''' <param name="FocusOnUserCodesB">A boolean indicating whether the form should focus on user-defined soil codes.</param>
    ''' <remarks>
    ''' This constructor initializes the form components, populates soil code data sources,
    ''' and updates the form's display based on user preferences and passed parameters.
    ''' It performs operations such as setting columns and rows, filling data grids,
    ''' and handling user-specified edits.
    ''' </remarks>
    Public Sub New(ByVal DSindex As Integer, ByVal FocusOnUserCodesB As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        ' Add any initialization after the InitializeComponent() call.
        Dim i As Integer
        Dim kmax As Integer

        ' Both code combos get the same names in SoilCodes order, so a combo index equals a
        ' SoilCodes index.
        kmax = MOD_SoilCodes.SoilCodes.GetUpperBound(0)
        For i = 0 To kmax
            CBX_SoilCode.Items.Add(MOD_SoilCodes.SoilCodes(i).Name)
            CBX_SoilCode2.Items.Add(MOD_SoilCodes.SoilCodes(i).Name)
        Next
        ' SoilCodes must hold at least one code. The case lists always come from SoilCodes(0), and
        ' this loop sits outside any Try, so an empty array makes the constructor throw.
        For i = 0 To MOD_SoilCodes.SoilCodes(0).S.Count - 1
            CBX_SoilCodeCase.Items.Add(MOD_SoilCodes.SoilCodes(0).S(i).Name)
            CBX_SoilCodeCase2.Items.Add(MOD_SoilCodes.SoilCodes(0).S(i).Name)
        Next

        UpdateDSgrid(MOD_3D_Project.DesignSections)


        ' Each Try below stands alone. A failure in one step still lets the following steps run
        ' with whatever was built so far, such as a partly filled UserSoilCodes1.
        Try
            For Each co As MOD_SoilCodes.General_SoilCode In MOD_SoilCodes.UserSoilCodes
                ' The grids are filled from the Clone results in UserSoilCodes1, not from
                ' MOD_SoilCodes.UserSoilCodes itself.
                UserSoilCodes1.Add(co.Clone)
            Next
        Catch ex As Exception
        End Try

        Try
            UpdateUserCodeUsageFromDS(DSuseMulti, MOD_3D_Project.DesignSections, UserSoilCodes1)
        Catch ex As Exception

        End Try

        Try
            UpdateDGRuserCodes(UserSoilCodes1, DGR)
        Catch ex As Exception

        End Try


        Dim kDS As Integer
        Try
            ' If this throws, kDS keeps its default of 0, and the loop at 159 still runs for
            ' section 0.
            kDS = MOD_3D_Project.DesignSections.GetUpperBound(0)
            ReDim DSuseMulti(kDS)
            For i = 0 To kDS
                ' Only the first stage decides whether a section uses multiple codes, which
                ' matches the check at 161.
                DSuseMulti(i) = MOD_3D_Project.DesignSections(i).Stages(0).UseMultipleCodes
            Next

        Catch ex As Exception

        End Try

        Try
            Update_DGR_UserDSnew(DGV_DSuserNew, MOD_3D_Project.Project3D.DesignSections, UserSoilCodes1, True)
            Dim Kmaximum As Double = UserSoilCodes1.Count - 1
            For i = 0 To kDS
                Try

                If MOD_3D_Project.Project3D.DesignSections(i).Stages(0).UseMultipleCodes Then
                    DGV_DSuserNew.Item(0, i).Value = 1 'Use multiple codes
                Else
                    ' In single-code mode only the first MultCode entry is shown. When there is
                    ' none, the first list entry is picked.
                    If MOD_3D_Project.Project3D.DesignSections(i).Stages(0).MultCode.Count > 0 Then
                        Dim k1 As Integer = MOD_3D_Project.Project3D.DesignSections(i).Stages(0).MultCode(0).UserCodeIndex 'use first

                        ' The stored index is clamped into 0..Kmaximum before it is used as a list
                        ' position. With 3 user codes, 5 becomes 2 and -1 becomes 0. With no user
                        ' codes Kmaximum is -1, so the index becomes -1, Items(-1) throws, and the
                        ' catch skips only this section.
                        k1 = Math.Min(Math.Max(k1, 0), Kmaximum)
                        DGV_DSuserNew.Item(1, i).Value = COL_UseList.Items(k1).ToString
                    Else
                        DGV_DSuserNew.Item(1, i).Value = COL_UseList.Items(0).ToString
                    End If

                End If

                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception

        End Try

        ' Index 1 is the second tab.
        If FocusOnUserCodesB Then TabControl1.SelectTab(1)

        ' ShowDialog blocks here until the form is hidden or closed, so the whole dialog runs
        ' inside this constructor. The steps after it run once the user leaves, and the caller
        ' gets back a form that has already been disposed.
        Me.ShowDialog()

        If GetValsB Then

            Try
                ' Values are read back only when GetValsB is True after the dialog returns.
                GetValuesForm(MOD_3D_Project.DesignSections)
            Catch ex As Exception
            End Try

        End If

        Try
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' after the values have been read.
            Me.Dispose()
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Updates the Design Section (DS) grid with the provided soil code and case details.
    ''' </summary>
    ''' <param name="DS">A reference to the array of design sections containing the soil codes and cases to update the grid.</param>
    ''' <remarks>
    ''' This method populates the DGV1 DataGridView with data related to the design sections.
    ''' Handles exceptions gracefully and ensures the DataGridView is updated only when data is available.
    ''' </remarks>
    Private Sub UpdateDSgrid(ByRef DS As MOD_DesignSection.DesignSection())
        Dim Tbl(,) As String


        Try
            MOD_DesignSection.GenerateSoilCodeTableAllDesignSections(DS, Tbl, True, RowSoilCodeIndex, RowSoilCaseIndex, RowDSindex, RowStageIndex)
            Dim JMAX As Integer
            Dim IMAX As Integer
            Dim I As Integer
            Dim J As Integer
            Dim MyRow() As String
            Try
                JMAX = Tbl.GetUpperBound(1)
                IMAX = Tbl.GetUpperBound(0)
                ReDim MyRow(IMAX)
                ' Tbl is indexed (column, row), so each J becomes one DGV1 row of IMAX+1 cells.
                ' For example, Tbl(4, 9) gives ten rows of five cells. The click handler looks up
                ' RowSoilCodeIndex by DGV1 row index, so rows are added in J order.
                For J = 0 To JMAX
                    For I = 0 To IMAX
                        MyRow(I) = Tbl(I, J)
                    Next
                    Me.DGV1.Rows.Add(MyRow)
                Next
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Event handler for the button click event of the exit button.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The event data.</param>
    ''' <remarks>
    ''' This method is invoked when the exit button is clicked.
    ''' Hides the form.
    ''' </remarks>
    Private Sub BTN_Exit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_Exit.Click
        ' Hiding a form shown with ShowDialog ends its modal loop, so this returns control to the
        ' constructor just after ShowDialog.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Handles the CellContentClick event of the DataGridView control to update the UI and data model based
    ''' on the selected cell's content and associated indices. Utilizes related methods to refresh data grids
    ''' and manage soil code data.
    ''' </summary>
    ''' <param name="sender">The source of the event, typically the DataGridView control.</param>
    ''' <param name="e">Provides data for the DataGridViewCellEventArgs event containing the row and column indices of the clicked cell.</param>
    ''' <remarks>
    ''' This method determines the index of the selected row and processes the associated soil code and case index.
    ''' Depending on the specific soil code index, the method updates the case grid either with selected case data or with
    ''' default data from `MOD_SoilCodes.SoilCodes(0)`. It also manages the visibility of the `GroupBox2` UI component based
    ''' on whether a valid soil code was selected. In the event of an exception, the error is handled gracefully.
    ''' </remarks>
    Private Sub DGV1_CellContentClick(ByVal sender As System.Object, ByVal e As Windows.Forms.DataGridViewCellEventArgs) Handles DGV1.CellContentClick, DGV1.CellEnter
        Dim RowIndex As Integer
        Try
            RowIndex = e.RowIndex


            ' RowSoilCodeIndex holds the code for each row. Zero or more selects that code and
            ' case. -2 hides the case details. Any other negative value shows the first case of
            ' SoilCodes(0). A header click gives RowIndex -1, so the lookup throws and the catch
            ' leaves the view as it was.
            If RowSoilCodeIndex(RowIndex) >= 0 Then
                UpdateCaseGrid(MOD_SoilCodes.SoilCodes(RowSoilCodeIndex(RowIndex)).S(RowSoilCaseIndex(RowIndex)))
                GroupBox2.Visible = True
            Else
                If RowSoilCodeIndex(RowIndex) = -2 Then 'case
                    GroupBox2.Visible = False
                Else
                    UpdateCaseGrid(MOD_SoilCodes.SoilCodes(0).S(0))
                    GroupBox2.Visible = True
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

End Class

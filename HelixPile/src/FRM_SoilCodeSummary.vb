' Declares the designer-held members of a Windows Forms form: DataGridView columns of text box,
' check box and button kinds, plus row-index arrays, a two-dimensional Boolean table, an updating
' flag and a list of MultCodeUse items. Teardown goes through the Dispose override, which releases
' the designer's component container and then hands off to the base form. The imported modules let
' their members be named here without qualification. The private fields at the end all start
' empty: the arrays and the list are Nothing and the flag is False until something assigns them.
Imports HelixPile.MOD_Stratigraphy
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_SoilCodes

''' <summary>
''' This form configures how code calculations shall be executed
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base Form disposal still runs even if releasing the
        ' container throws, so the form's own resources are not left behind.
        Try
            ' Components are released only on an explicit dispose (disposing True), because on a
            ' finalizer path (False) they may already have been collected. The Nothing check
            ' covers a form whose designer code never created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base call comes last, so the form's child components are released before the
            ' form itself.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Columns are declared WithEvents so their events can be handled with Handles clauses. Friend
    ''' lets other code in the same assembly reach them.
    ''' </summary>
    Friend WithEvents Col9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Col13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FSearthRes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FdriveEarth As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_WatDR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_WatRES As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FHYD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FHYD_dSTAB As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' This column and the other DataGridViewCheckBoxColumn fields show a check box in each cell
    ''' instead of editable text.
    ''' </summary>
    Friend WithEvents COL_MultInParatie As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_UseWallFS As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents CBX_Qskin As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_Qskin As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Qnails As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_PL As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_NailsFR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Cnails As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_SuNail As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_UseFS_STR_Nails As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_STR_NAILS As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_DivideRatEnd As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_UseFS_Str_SNFacing As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_SNFacing As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_SNFacingPermanent As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Use_SR_FS As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_steelstrips_static As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_steelstrips_eq As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_steelgrids_static As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_steelgrids_eq As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_geosynthetic_static As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_geosynthetic_eq As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_DoNotUseNetWater As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_Bearing As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_Sliding As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_F_VAR_FAR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_F_PERM_FAV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_Use_FS_SoilR_GEO As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents COL_FS_SoilR_GEO As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_SoilR_GEO_EQ As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents COL_FS_BEAR_MSE As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' A button column shows a clickable button in every row. Clicks arrive through the grid's cell
    ''' click events, not through the column itself.
    ''' </summary>
    Friend WithEvents COL_CASE_EDIT As System.Windows.Forms.DataGridViewButtonColumn

    ''' <summary>
    ''' Declared with no bounds, so each of these arrays is Nothing until it is ReDim'd or assigned,
    ''' and reading an element before then throws.
    ''' </summary>
    Dim RowDSindex() As Integer
    Dim RowStageIndex() As Integer
    Dim RowSoilCodeIndex() As Integer
    Dim RowSoilCaseIndex() As Integer
    ''' <summary>
    ''' Both dimensions are fixed only when the table is allocated, so it also starts as Nothing.
    ''' </summary>
    Dim DSuserCodeUsage(,) As Boolean
    Dim DSuseMulti() As Boolean
    ''' <summary>
    ''' Starts as False, the Boolean default.
    ''' </summary>
    Dim DGVSareUpdating As Boolean
    ''' <summary>
    ''' Declared without New, so the list is Nothing until assigned, and calling Add on it before
    ''' then would throw.
    ''' </summary>
    Dim MyComb As List(Of MultCodeUse)
End Class

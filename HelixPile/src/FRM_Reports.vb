' Declares a Windows Forms report dialog together with the report settings it shares. Its controls
' include three buttons, a checked list box for stage graphs and a drag button. A default
' ReportTemplate and a logo directory are Shared, so every instance of the form sees the same
' values, while each instance holds its own template. Three groups of Integer constants are
' numbered from zero with no gaps, and each group ends in a count that is one past its last index,
' so the count can size an array that the constants index. Private fields at the end hold
' per-instance state for tree-node and list-item dragging.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FRM_Reports
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' The container is only released when disposing is True. The base call still runs in
            ' both cases.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents brep221 As Elegant.Ui.Button
    Friend WithEvents brep223 As Elegant.Ui.Button
    Friend WithEvents brep222 As Elegant.Ui.Button
    Friend WithEvents lstStageGraphs As System.Windows.Forms.CheckedListBox
    Friend WithEvents BTN_Drag As Elegant.Ui.Button

    ''' <summary>
    ''' Because this field is Shared, a single ReportTemplate instance exists for the class, and
    ''' every open form refers to that same object.
    ''' </summary>
    Public Shared defaultTemplate As New ReportTemplate()
    ''' <summary>
    ''' This starts as False. Being Shared, it is one flag for all form instances rather than one
    ''' per form.
    ''' </summary>
    Public Shared defaultTemplateInitialized As Boolean = False
    ''' <summary>
    ''' This is the per-instance template, separate from the Shared default above. It is Nothing
    ''' until something assigns it.
    ''' </summary>
    Public template As ReportTemplate
    Public Shared defaultLogoFile As String = "logoDefault.jpg"
    ''' <summary>
    ''' When the startup path ends in "bin", its last four characters are cut off before "\TXTdata\"
    ''' is appended. For example, "C:\App\bin" becomes "C:\App\TXTdata\", while "C:\App" becomes
    ''' "C:\App\TXTdata\" unchanged. This is computed once, when the class is first used.
    ''' </summary>
    Public Shared reportLogoDirectory As String = CStr(IIf(Application.StartupPath.EndsWith("bin"), Application.StartupPath.Substring(0, Application.StartupPath.Length - 4), Application.StartupPath)) & "\TXTdata\"


    '----- SECTIONS
    Public reportSectionStrings() As String
    ''' <summary>
    ''' These section indices run from 0 to 99 without gaps. SEC_COUNT is 100, one past the last
    ''' index. Adding a section means giving it the next free value and raising SEC_COUNT to match.
    ''' </summary>
    Public Const SEC1_GLOBAL_PROPERTIES = 0
    Public Const SEC1_MODEL = 1
    Public Const SEC1_RESULTS = 2
    Public Const SEC1_SLOPE_STABILITY = 3
    Public Const SEC1_COSTS = 4
    Public Const SECN_DESIGN_CODES = 5
    Public Const SECN_SOIL_TYPES = 6
    Public Const SECN_SOIL_LAYERS = 7
    Public Const SECN_STRUCTURAL_MATERIALS = 8
    Public Const SECN_WALL_SECTIONS = 9
    Public Const SECN_GRAVITY_WALL_SECTIONS = 10
    Public Const SEC2_STRUCTURAL_SECTIONS = 11
    Public Const SECN_STRUTS = 12
    Public Const SECN_SLABS = 13
    Public Const SECN_TIEBACKS = 14
    Public Const SECN_RAKERS = 15
    Public Const SEC2_GLOBAL_LOADS = 16
    Public Const SECN_FOOTINGS = 17
    Public Const SECN_BUILDINGS = 18
    Public Const SECN_VEHICLES = 19
    Public Const SECN_3D_POINT_LOADS = 20
    Public Const SECN_AREA_LOADS = 21
    Public Const SECN_STATISTICAL_SOIL_DATA = 22
    Public Const SECN_PROJECT_INFORMATION = 23
    Public Const SECN_WALL_PROPERTIES = 24
    Public Const SECN_STAGE_SKETCH = 25
    Public Const SECN_STAGE_ASSUMPTIONS = 26
    Public Const SECN_SUPPORT_PROPERTIES = 27
    Public Const SECN_QUICK_SUMMARY = 28
    Public Const SECN_TOE_STABILITY = 29
    Public Const SECN_DETAIL_TABLES = 30
    Public Const SECN_STAGE_GRAPHS = 31
    Public Const SEC2_LOADS_AND_CONDITIONS = 32
    Public Const SECN_LINE_LOADS_TABLES = 33
    Public Const SECN_SURCHARGE_TABLES = 34
    Public Const SECN_PRESCRIBED_CONDITIONS = 35
    Public Const SEC2_SUPPORTS = 36
    Public Const SECN_REACTIONS = 37
    Public Const SECN_STRESS_CHECKS = 38
    Public Const SECN_CAPACITIES = 39
    Public Const SEC2_FLOWNETS_CONTOURS = 40
    Public Const SECN_WATER_PRESSURE_SHADING = 41
    Public Const SECN_WATER_HEAD_SHADING = 42
    Public Const SECN_WATER_HEAD_GRID = 43
    Public Const SECN_UPLIFT_FS = 44
    Public Const SECN_TOTAL_VERTICAL_STRESS = 45
    Public Const SECN_EFFECTIVE_VERTICAL_STRESS = 46
    Public Const SECN_STATISTICAL_RESTULTS_ALL_STAGES = 47
    Public Const SECN_SLOPE_STABILITY_ASSUMPTIONS = 48
    Public Const SECN_SLOPE_STABILITY_CONTOURS = 49
    Public Const SECN_SLOPE_STABILITY_SLICE_RESULTS = 50
    Public Const SECN_BASIC_COST_DATA = 51
    Public Const SECN_COST_ESTIMATE_SUMMARY = 52
    Public Const SECN_COST_EST_VS_TIME_GRAPH = 53
    Public Const SECN_COST_EST_VS_STAGE = 54
    Public Const SECN_ACTUAL_EXPENSE_TABLES = 55

    Public Const SECN_CONSTRUCTION_TEAM_DATA = 56
    Public Const SECN_CONSTRUCTION_TEAM_CREWS = 57
    Public Const SECN_INDEX = 58
    Public Const SECN_SUMMARY_TABLES = 59
    Public Const SECN_BASICS_AND_UNITS = 60
    Public Const SECN_SCOPE = 61
    Public Const SECN_REFERENCES = 62
    Public Const SECN_CODES = 63
    Public Const SECN_GENERAL_ASSUMPTIONS = 64
    Public Const SECN_DESIGN_PARAMETERS = 65
    Public Const SECN_SEISMIC = 66
    Public Const SECN_SLOPE_SOILNAILS_ONE_DS = 67
    Public Const SECN_WALE_SECTIONS = 68
    Public Const SECN_WALEBEAM_RESULTS = 69
    Public Const SECN_SLOPE_SOILNAIL_ALL_NAILS = 70

    Public Const SECN_HELICAL = 71
    Public Const SECN_SETTLEMENTS = 72
    Public Const SECN_CLOUGH_DXP = 73
    Public Const SECN_CLOUGH_DX = 74
    Public Const SECN_SOILNAIL_GRAPHS = 75
    Public Const SECN_MOMENT_TABLES = 76
    Public Const SECN_FAILUREMODE_SKETCHES = 77
    Public Const SECN_LOADGROUP_DATA = 78
    Public Const SECN_STAGE_SKETCH_DEPTH_ANALYSIS = 79
    Public Const SECN_STAGE_SKETCH_SETTLEMENT_ANALYSIS = 80
    Public Const SECN_PY_RESPONSE_DATA = 81
    Public Const SECN_INSTALLATION_TORQUE = 82
    Public Const SECN_PLATE_RESULTS = 83
    Public Const SECN_STRESS_POINTS = 84
    Public Const SECN_DETAILED_CALCULATIONS = 85
    Public Const SECN_STAGE_LATERALRESULTS = 86
    Public Const SECN_STRESS_POINTS_LATERAL = 87
    Public Const SECN_STRESS_POINTS_LATERAL_TABLE = 88

    Public Const SEC4_PILEGROUP_PILECAP = 89

    Public Const SECN_PILEGROUP_STAGE_SUMMARY = 90
    Public Const SECN_PILEGROUP_Lateral_result_views = 91
    Public Const SECN_PILEGROUP_moments = 92
    Public Const SECN_PILEGROUP_shears = 93
    Public Const SECN_PILEGROUP_lateral_displacements = 94
    Public Const SECN_PILEGROUP_settlements = 95

    Public Const SECN_PILEGROUP_Individual_pile_table_results = 96
    Public Const SECN_PILEGROUP_Pile_cap_data = 97

    Public Const SECN_PILECAP_REINFORCEMENT_COMPLETE_RESULTS = 98
    Public Const SECN_PILECAP_PUNCHING_SUMMARY = 99
    ''' <summary>
    ''' This is one past the highest section index (99). An array indexed by the SEC constants needs
    ''' exactly this many elements.
    ''' </summary>
    Public Const SEC_COUNT = 100

    '-----STAGE RESULTS
    Public detailResultDefault() As Boolean
    Public detailResultStrings() As String
    ''' <summary>
    ''' The detail result indices run from 0 to 9, and DET_COUNT is 10. The first eight names match
    ''' the STG constants value for value. Only the two wall capacity entries, 8 and 9, have no
    ''' stage-graph counterpart.
    ''' </summary>
    Public Const DET_TOTAL_PRESSURES = 0
    Public Const DET_SOIL_PRESSURES = 1
    Public Const DET_SURCHARGE_PRESSURES = 2
    Public Const DET_WATER_PRESSURES = 3
    Public Const DET_BENDING_MOMENTS = 4
    Public Const DET_SHEAR_REACTIONS = 5
    Public Const DET_WALL_DEFLECTIONS = 6
    Public Const DET_SEISMIC_PRESSURES = 7
    Public Const DET_WALL_BENDING_CAPACITY = 8
    Public Const DET_WALL_SHEAR_CAPACITY = 9
    ''' <summary>
    ''' This is one past DET_WALL_SHEAR_CAPACITY (9), so it is the length needed for arrays indexed
    ''' by the DET constants.
    ''' </summary>
    Public Const DET_COUNT = 10

    Public stageGraphStrings() As String
    ''' <summary>
    ''' The stage graph indices run from 0 to 7, and STG_COUNT is 8. Each STG value equals the DET
    ''' constant with the same suffix, so an index from one group names the same quantity in the
    ''' other, up to index 7.
    ''' </summary>
    Public Const STG_TOTAL_PRESSURES = 0
    Public Const STG_SOIL_PRESSURES = 1
    Public Const STG_SURCHARGE_PRESSURES = 2
    Public Const STG_WATER_PRESSURES = 3
    Public Const STG_BENDING_MOMENTS = 4
    Public Const STG_SHEAR_REACTIONS = 5
    Public Const STG_WALL_DEFLECTIONS = 6
    Public Const STG_SEISMIC_PRESSURES = 7
    Public Const STG_COUNT = 8

    '----Template files
    Private nodeToDrop As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' These drag-tracking fields are instance members, not Shared, so two open report forms do not
    ''' interfere with each other's move state.
    ''' </summary>
    Private counter As Integer
    Private moving As Boolean
    Private movingItem As ListElement
    Private lastInd As Integer
    Private moved As Boolean

End Class

' Holds a building's layout, floor and column counts, loads, structural sections, footings, walls
' and settlement-damage results as public fields that other code fills and reads. Its one method
' turns the per-stage IsActive flags into the list of stage indices where the building is present,
' and it carries the final flag on to any later stages.
Partial Module MOD_Buildings
    Partial Public Class Building
        Public Name As String

        Public BuildingType As Integer
        Public ShowName As Boolean
        Public ShortVersion As Boolean
        ''' <summary>
        ''' Indexed by stage number from 0, with one flag per stage.
        ''' </summary>
        Public IsActive() As Boolean
        Public X0 As Double
        Public Y0 As Double
        Public Xwidth As Double
        Public Ywidth As Double
        Public nFloors As Integer
        Public nBasement As Integer
        Public H As Double		'ACTUAL FLOOR TO FLOOR HEIGHT
        Public Hb As Double
        Public GradeEL As Double
        Public LL As Double
        Public DL As Double
        Public DLB As Double
        Public LLB As Double
        ''' <summary>
        ''' These are the allowed values of DamageAnalysisMode.
        ''' </summary>
        Public Const DamageAnalysisMode_Ignore As Integer = 0
        Public Const DamageAnalysisMode_SingleDesignSection As Integer = 1
        Public Const DamageAnalysisMode_Plan As Integer = 2
        Public Const DamageAnalysisMode_Plan_Quick As Integer = 3

        Public nXcol As Integer
        Public nYcol As Integer
        Public FootBx As Double
        Public FootBy As Double
        Public FootT As Double
        Public HasGradeBeams As Boolean
        Public Floors(,,) As Floor
        Public FloorT As Double
        Public FloorTB As Double
        Public FloorTBase As Double
        Public ColSec As Section
        Public ColDENS As Double

        Public BeamSec As Section
        Public BeamDENS As Double
        Public HasBeams As Boolean
        Public GradeBeam As Section
        ''' <summary>
        ''' All three wall objects are created with each Building, so they exist even when the
        ''' matching Has...Walls flag is False.
        ''' </summary>
        Public BasementWall As New BuildingWall
        Public ExteriorWall As New BuildingWall
        Public InteriorWall As New BuildingWall
        Public HasBasementWalls As Boolean
        Public HasExteriorWalls As Boolean
        Public HasInteriorWalls As Boolean
        Public ExteriorWallBottom_Continuous As Boolean
        Public ExteriorWallTop_Continuous As Boolean
        Public ExteriorWallLeft_Continuous As Boolean
        Public ExteriorWallRight_Continuous As Boolean
        Public Columns(,,) As BuildingColumn
        Public Foot(,) As Footing
        Public Beams() As BuildingBeam
        Public Walls() As BuildingWall
        'Settlements
        Public DamageAnalysisMode As Integer
        Public DSindex As Integer
        ''' <summary>
        ''' Starts empty for each new Building, and the summary object beside it is also created up
        ''' front.
        ''' </summary>
        Public WallDamageResults As New List(Of MOD_BuildingDamage.BuildingWallSettlementResults)
        Public WallDamageSummary As New MOD_BuildingDamage.Building_SettlementDamage

        Public IncludeReliefLoad As Boolean
        Public THETA As Double
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath
        Public UseBaseSlab As Boolean
        Public BaseArea As UniformAreaSurcharge

        ''' <summary>
        ''' This returns the stage indices from 0 to nStages where the building is active. Stages
        ''' past the end of IsActive inherit its last entry. With IsActive {False, True, True} and
        ''' nStages 4 the result is 1, 2, 3, 4.
        ''' </summary>
        Public Function ReturnListOfActiveStages(nStages) As List(Of Integer)
            Dim out As New List(Of Integer)
            Dim i As Integer
            ' IsActive needs at least one entry. With an empty array IsActive(uB) below reads
            ' index -1 and throws.
            Dim uB = IsActive.GetUpperBound(0)
            For i = 0 To uB
                ' Flags past nStages are ignored, so with IsActive {True, False, True} and nStages
                ' 1 the loop adds only 0.
                If i <= nStages Then
                    If IsActive(i) = True Then out.Add(i)
                End If
            Next i
            ' Only a True last flag extends to later stages, so with IsActive {True, False} and
            ' nStages 3 the result stays just 0. A negative nStages gives an empty list.
            If nStages > uB And IsActive(uB) Then
                For i = uB + 1 To nStages
                    out.Add(i)
                Next i
            End If
            ' Indices come out in ascending order with no repeats, since the first loop stops at
            ' uB and the second starts at uB + 1.
            Return out
        End Function
    End Class


End Module

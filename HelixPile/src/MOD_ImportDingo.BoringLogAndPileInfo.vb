' Groups imported Dingo test records and pile records into lookups and summary figures.
' Atterberg-limit and triaxial records are bucketed by location ID and sorted by depth, which
' matches the shape of the dictionaries in SoilProperties. Pile detail records are keyed by pile
' ID. Pile lists are reduced to counts per installation method and per material, to
' min/max/average length and dimension, and to a depth-sorted geology list per pile. These results
' match the properties of DingoPileInfoData. A fixed table maps data-group codes to readable
' descriptions.
Imports System.Data
Imports Microsoft.Office.Interop

Imports MathNet.Numerics
Imports MathNet.Numerics.Statistics
Imports MathNet.Numerics.Distributions
Imports Clipper2Lib
Imports DxfLib = netDxf

Imports System.Drawing
Imports System.Numerics
Imports OpenTK
Imports OpenTK.Graphics
Imports netDxf
Imports netDxf.Entities

Imports GMap.NET.WindowsStore
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports GMap.NET.WindowsPresentation
Imports System.Drawing.RotateFlipType

Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.DataVisualization.Charting
Imports netDxf.Tables
Imports TopoMarkMapProjections.Helpers.ProjectedCoordinate

Imports System.Data.Common
Imports System.Data.OleDb
Imports MathNet.Numerics.LinearAlgebra

Partial Module MOD_ImportDingo

#Region "Dingo_Boring_Log"

    ''' <summary>
    ''' Dingo导出的钻孔数据导入器
    ''' </summary>
    Partial Public Class BoringLogImporter

        ''' <summary>
        ''' 组织土壤性质数据（按位置分组）
        ''' </summary>
        Private Function OrganizeAtterbergLimitsByLocation(atterbergLimits As List(Of AtterbergLimit)) As Dictionary(Of String, List(Of AtterbergLimit))
            ' Records whose LocationId is Nothing or empty are skipped. Keys compare
            ' case-sensitively, so "BH1" and "bh1" become separate groups.
            Dim Result As New Dictionary(Of String, List(Of AtterbergLimit))()

            For Each atterberg In atterbergLimits
                If Not String.IsNullOrEmpty(atterberg.LocationId) Then
                    If Not Result.ContainsKey(atterberg.LocationId) Then
                        Result(atterberg.LocationId) = New List(Of AtterbergLimit)()
                    End If
                    Result(atterberg.LocationId).Add(atterberg)
                End If
            Next

            ' 按深度排序
            For Each locationId In Result.Keys.ToList()
                ' OrderBy is stable, so records at equal depth keep their input order: depths 5,
                ' 2, 5 come out as 2, then the first 5, then the second 5.
                Result(locationId) = Result(locationId).OrderBy(Function(a) a.Depth).ToList()
            Next

            Return Result
        End Function

        ''' <summary>
        ''' 组织三轴试验数据（按位置分组）
        ''' </summary>
        Private Function OrganizeTriaxialTestsByLocation(triaxialTests As List(Of DingoTriaxialTest)) As Dictionary(Of String, List(Of DingoTriaxialTest))
            ' Same grouping rule as the Atterberg method: empty or missing LocationId drops the
            ' record, and each group is later sorted by depth.
            Dim Result As New Dictionary(Of String, List(Of DingoTriaxialTest))()

            For Each triaxial In triaxialTests
                If Not String.IsNullOrEmpty(triaxial.LocationId) Then
                    If Not Result.ContainsKey(triaxial.LocationId) Then
                        Result(triaxial.LocationId) = New List(Of DingoTriaxialTest)()
                    End If
                    Result(triaxial.LocationId).Add(triaxial)
                End If
            Next

            ' 按深度排序
            For Each locationId In Result.Keys.ToList()
                ' Stable sort again, so triaxial tests sharing a depth stay in the order they were
                ' read.
                Result(locationId) = Result(locationId).OrderBy(Function(t) t.Depth).ToList()
            Next

            Return Result
        End Function

    End Class

    ''' <summary>
    ''' 字典辅助方法
    ''' </summary>
    Public Class DictionaryUtils

        ''' <summary>
        ''' Works like TryGetValue with a fallback. For {"A": 3} with Integer values, key "B"
        ''' returns defaultValue, which is 0 when omitted because Nothing becomes the type's
        ''' default. A Nothing dictionary is rejected up front with ArgumentNullException.
        ''' </summary>
        Public Shared Function GetValueOrDefault(Of TKey, TValue)(dict As Dictionary(Of TKey, TValue), key As TKey, Optional defaultValue As TValue = Nothing) As TValue
            If dict Is Nothing Then
                Throw New ArgumentNullException("dict")
            End If

            Dim value As TValue = Nothing
            ' TryGetValue overwrites value only on a hit, so the Nothing initialiser is never
            ' returned.
            If dict.TryGetValue(key, value) Then
                Return value
            Else
                Return defaultValue
            End If
        End Function

    End Class

    ''' <summary>
    ''' 钻孔记录数据
    ''' </summary>
    Public Class BoringLogData
        ''' <summary>
        ''' Every property starts as an empty instance, so a freshly created object never exposes
        ''' Nothing collections.
        ''' </summary>
        Public Property ProjectInfo As New DingoProjectInfo()
        Public Property Locations As New List(Of DingoLocation)()
        Public Property GeologyLayers As New Dictionary(Of String, List(Of GeologyLayer))()
        ''' <summary>
        ''' Keyed by a string ID like the other per-location dictionaries, so callers index by that
        ''' ID rather than scanning Locations.
        ''' </summary>
        Public Property SPTResults As New Dictionary(Of String, List(Of DingoSPTResult))()
        Public Property SoilProperties As New SoilProperties()
    End Class

    ''' <summary>
    ''' 土壤特征数据
    ''' </summary>
    Public Class SoilProperties
        ''' <summary>
        ''' Has the same shape as the result of OrganizeAtterbergLimitsByLocation: location ID to a
        ''' depth-sorted list.
        ''' </summary>
        Public Property AtterbergLimits As New Dictionary(Of String, List(Of AtterbergLimit))
        Public Property TriaxialTests As New Dictionary(Of String, List(Of DingoTriaxialTest))

    End Class

    ''' <summary>
    ''' 桩基尺寸信息
    ''' </summary>
    Public Class DingoPileDimensions
        ''' <summary>
        ''' All six values stay 0 when no pile supplies the matching measurement, so a 0 here can
        ''' mean "no data" as well as a real zero.
        ''' </summary>
        Public Property MinLength As Double
        Public Property MaxLength As Double
        Public Property AvgLength As Double
        Public Property MinDiameter As Double
        Public Property MaxDiameter As Double
        Public Property AvgDiameter As Double
    End Class

#End Region '"Dingo_Boring_Log"

#Region "Dingo_Pile_Info"

    ''' <summary>
    ''' Dingo桩基信息导入器
    ''' </summary>
    Public Class DingoPileInfoImporter

        Private ReadOnly importer As New DingoImporter()

        ''' <summary>
        ''' 组织钻孔桩详细数据（以桩ID为键）
        ''' </summary>
        Private Function OrganizeBoredPileDetailsByPileId(boredDetails As List(Of DingoBoredPileDetail)) As Dictionary(Of String, DingoBoredPileDetail)
            ' Duplicate PileId values do not throw. The indexer assignment keeps the last record,
            ' so for two details both with ID "P1", the second one wins.
            Dim Result As New Dictionary(Of String, DingoBoredPileDetail)()

            For Each pile In boredDetails
                If Not String.IsNullOrEmpty(pile.PileId) Then
                    Result(pile.PileId) = pile
                End If
            Next

            Return Result
        End Function

        ''' <summary>
        ''' 组织打入桩详细数据（以桩ID为键）
        ''' </summary>
        Private Function OrganizeDrivenPileDetailsByPileId(drivenDetails As List(Of DingoDrivenPileDetail)) As Dictionary(Of String, DingoDrivenPileDetail)
            ' Last-wins by PileId, and records with an empty ID are dropped, exactly as for bored
            ' piles.
            Dim Result As New Dictionary(Of String, DingoDrivenPileDetail)()

            For Each pile In drivenDetails
                If Not String.IsNullOrEmpty(pile.PileId) Then
                    Result(pile.PileId) = pile
                End If
            Next

            Return Result
        End Function

        ''' <summary>
        ''' 提取桩类型统计
        ''' </summary>
        Private Function ExtractPileTypes(piles As List(Of DingoPile)) As Dictionary(Of String, Integer)
            ' Counts piles per InstallationMethod string, case-sensitively. Methods "CFA", "CFA",
            ' "Driven", "" give {"CFA": 2, "Driven": 1}, because the empty value is not counted.
            Dim Result As New Dictionary(Of String, Integer)

            For Each pile In piles
                If Not String.IsNullOrEmpty(pile.InstallationMethod) Then
                    If Not Result.ContainsKey(pile.InstallationMethod) Then
                        Result(pile.InstallationMethod) = 0
                    End If
                    ' The zero entry created just above lets += work on a key that did not exist
                    ' before.
                    Result(pile.InstallationMethod) += 1
                End If
            Next

            Return Result
        End Function

        ''' <summary>
        ''' 提取桩材料统计
        ''' </summary>
        Private Function ExtractPileMaterials(piles As List(Of DingoPile)) As Dictionary(Of String, Integer)
            ' Same tally as for installation methods, keyed on Material, and blank materials are
            ' ignored.
            Dim Result As New Dictionary(Of String, Integer)

            For Each pile In piles
                If Not String.IsNullOrEmpty(pile.Material) Then
                    If Not Result.ContainsKey(pile.Material) Then
                        Result(pile.Material) = 0
                    End If
                    Result(pile.Material) += 1
                End If
            Next

            Return Result
        End Function

        ''' <summary>
        ''' 提取桩尺寸统计
        ''' </summary>
        Private Function ExtractPileDimensions(piles As List(Of DingoPile)) As DingoPileDimensions
            ' Length and Dimension are summarised separately, so a pile missing one value still
            ' counts toward the other.
            Dim Result As New DingoPileDimensions()

            ' 统计长度
            Dim lengths As New List(Of Double)()
            For Each pile In piles
                If pile.Length.HasValue Then
                    lengths.Add(pile.Length.Value)
                End If
            Next

            ' Each statistic uses only the piles that have a value. Lengths 10, missing, 20 give
            ' Min 10, Max 20 and Avg 15, not 10.
            If lengths.Count > 0 Then
                Result.MinLength = lengths.Min()
                Result.MaxLength = lengths.Max()
                Result.AvgLength = lengths.Average()
            End If

            ' 统计直径
            Dim diameters As New List(Of Double)()
            For Each pile In piles
                ' The diameter figures are taken from the Dimension property.
                If pile.Dimension.HasValue Then
                    diameters.Add(pile.Dimension.Value)
                End If
            Next

            If diameters.Count > 0 Then
                Result.MinDiameter = diameters.Min()
                Result.MaxDiameter = diameters.Max()
                Result.AvgDiameter = diameters.Average()
            End If

            Return Result
        End Function

        ''' <summary>
        ''' 提取桩地质数据
        ''' </summary>
        Private Function ExtractPileGeology(piles As List(Of DingoPile), geologyLayers As List(Of GeologyLayer)) As Dictionary(Of String, List(Of GeologyLayer))
            ' Every pile with a non-empty Id gets the whole layer list sorted by TopDepth, not a
            ' subset chosen per pile. ToList builds a separate list for each pile, and duplicate
            ' pile Ids keep one entry.
            Dim Result As New Dictionary(Of String, List(Of GeologyLayer))()

            ' 如果没有地质数据，返回空字典
            If geologyLayers.Count = 0 Then
                Return Result
            End If

            For Each pile In piles
                If Not String.IsNullOrEmpty(pile.Id) Then
                    ' The sort runs again for each pile, so the cost grows with piles times
                    ' layers.
                    Result(pile.Id) = geologyLayers.OrderBy(Function(g) g.TopDepth).ToList()
                End If
            Next

            Return Result
        End Function

    End Class

    ''' <summary>
    ''' 桩基信息数据
    ''' </summary>
    Public Class DingoPileInfoData

        ''' <summary>
        ''' Defaults are empty instances, matching the empty results the Extract and Organize
        ''' methods return for empty input.
        ''' </summary>
        Public Property ProjectInfo As New DingoProjectInfo()
        Public Property Piles As New List(Of DingoPile)()
        Public Property BoredPileDetails As New Dictionary(Of String, DingoBoredPileDetail)()
        Public Property DrivenPileDetails As New Dictionary(Of String, DingoDrivenPileDetail)()

        Public Property PileTypes As New Dictionary(Of String, Integer)()
        Public Property PileMaterials As New Dictionary(Of String, Integer)()
        ''' <summary>
        ''' Holds zeros when no pile reported length or dimension, because ExtractPileDimensions
        ''' leaves untouched fields at 0.
        ''' </summary>
        Public Property PileDimensions As New DingoPileDimensions()
        Public Property PileGeology As New Dictionary(Of String, List(Of GeologyLayer))()

    End Class

#End Region '"Dingo_Pile_Info"

#Region "Dingo_Excel_Processor"

    ''' <summary>
    ''' Dingo Excel文件处理器
    ''' </summary>
    Partial Public Class DingoExcelImporter

        ' 预定义的表定义字典
        Private ReadOnly tableDefinitions As New Dictionary(Of String, String) From {
            {"PROJ", "Project information"},
            {"LOCA", "Location information"},
            {"GEOL", "Geology information"},
            {"LLPL", "Atterberg Limits"},
            {"ISPT", "Standard Penetration Test data"},
            {"CPT", "Cone Penetrometer Test Data"},
            {"TRIG", "Triaxial test data (undrained shear strength)"},
            {"CULN", "Undrained shear strength design lines"},
            {"CONS", "Consolidation test data"},
            {"WSTG", "Water strike data"},
            {"PIEZ", "Piezometric head data"},
            {"PILE", "Pile details"},
            {"BORE", "Bored pile details"},
            {"DRIV", "Driven pile details"},
            {"PTST", "Pile test details"},
            {"PSLT", "Pile static load test results"},
            {"CTST", "Concrete test data"},
            {"CYCL", "Pile cyclic load test results"}
        }

    End Class

#End Region '"Dingo_Excel_Processor"

End Module

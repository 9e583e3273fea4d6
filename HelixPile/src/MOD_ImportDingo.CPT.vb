' Reads the CPT table of a workbook into CPT points, like the SPT and Atterberg extractors.
Partial Module MOD_ImportDingo
    Partial Public Class DingoExcelImporter
        ''' <summary>One point per row with a LOCA_ID; headings CPT_* (or AGS SCPT_*). Rf (%) is fs/qc*100
        ''' when the row gives none. Empty list when the table is absent.</summary>
        Private Function ExtractCPTData(cptTable As DingoDataTable) As List(Of CPTDataPointDingo)
            Dim L As New List(Of CPTDataPointDingo)
            If cptTable Is Nothing OrElse cptTable.Rows Is Nothing Then Return L
            For Each row In cptTable.Rows
                Dim f = Function(k1 As String, k2 As String) As String
                            If row.ContainsKey(k1) Then Return row(k1)
                            If k2 <> "" AndAlso row.ContainsKey(k2) Then Return row(k2)
                            Return Nothing
                        End Function
                Dim p As New CPTDataPointDingo With {
                    .LocationId = f("LOCA_ID", ""),
                    .Depth = SafeParseDouble(f("CPT_DPTH", "SCPT_DPTH")),
                    .QcValue = SafeParseDouble(f("CPT_QC", "SCPT_RES")),
                    .QtValue = SafeParseDouble(f("CPT_QT", "SCPT_QT")),
                    .FsValue = SafeParseDouble(f("CPT_FS", "SCPT_FRES")),
                    .U2Value = SafeParseDouble(f("CPT_U2", "SCPT_PWP2")),
                    .U0Value = SafeParseDouble(f("CPT_U0", "SCPT_PWP0")),
                    .U1Value = SafeParseDouble(f("CPT_U1", "SCPT_PWP1")),
                    .RfValue = SafeParseDouble(f("CPT_RF", "SCPT_FRR")),
                    .SoilType = f("CPT_TYPE", "CPT_SBT"),
                    .Remarks = f("CPT_REM", "SCPT_REM")}
                If Not p.RfValue.HasValue AndAlso p.FsValue.HasValue AndAlso p.QcValue.GetValueOrDefault > 0 Then p.RfValue = p.FsValue / p.QcValue * 100
                If Not String.IsNullOrEmpty(p.LocationId) Then L.Add(p)
            Next
            Return L
        End Function
    End Class
End Module
